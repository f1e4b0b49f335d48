/* Stand-in for inpout32.dll, the port driver and the chips behind the ports (Super I/O, hardware
 * monitor, embedded controller, SMBus controller). It loads the file named by INPOUT32_PORTS,
 * text lines of two kinds ('#' starts a comment, numbers are 0x.. hex or decimal):
 *   port value                        a port that always reads value (a status port)
 *   dataport indexport index value    a chip register: dataport reads value while index is the
 *                                     last value written to indexport
 * Writing a data port stores into the selected register, or selects when the data port is its
 * own index port; reading a data port moves the selection on by one. Any other port reads what
 * was last written to it. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define PORTS 65536
#define MAX_REGISTERS 4096

static int loaded;
static int last[PORTS];         /* last value written to each port */
static int fixed[PORTS];        /* value of a port that always reads the same */
static char is_fixed[PORTS];
static int index_port[PORTS];   /* for a data port: its index port, or -1 */
static struct { int data, index, value; } reg[MAX_REGISTERS];
static int regs;

static void load(void) {
  const char *name = getenv("INPOUT32_PORTS");
  char line[256];
  FILE *f;
  loaded = 1;
  memset(index_port, -1, sizeof index_port);
  if (!name || !(f = fopen(name, "r"))) return;
  while (fgets(line, sizeof line, f)) {
    long n[4];
    int count = 0;
    char *p = strchr(line, '#'), *end;
    if (p) *p = 0;
    for (p = line; count < 4; p = end) {
      n[count] = strtol(p, &end, 0);
      if (end == p) break;
      count++;
    }
    if (count == 2 && n[0] >= 0 && n[0] < PORTS) {
      fixed[n[0]] = (int)n[1];
      is_fixed[n[0]] = 1;
    } else if (count == 4 && n[0] >= 0 && n[0] < PORTS && regs < MAX_REGISTERS) {
      index_port[n[0]] = (int)n[1];
      reg[regs].data = (int)n[0];
      reg[regs].index = (int)n[2];
      reg[regs++].value = (int)n[3];
    }
  }
  fclose(f);
}

static int find(int data, int index) {
  for (int i = 0; i < regs; i++)
    if (reg[i].data == data && reg[i].index == index) return i;
  return -1;
}

int Inp32(int port) {
  port &= PORTS - 1;
  if (!loaded) load();
  if (is_fixed[port]) return fixed[port];
  if (index_port[port] >= 0) {
    int selected = last[index_port[port]];
    int i = find(port, selected);
    last[index_port[port]] = selected + 1;
    return i >= 0 ? reg[i].value : 0;
  }
  return last[port];
}

void Out32(int port, int value) {
  port &= PORTS - 1;
  if (!loaded) load();
  if (index_port[port] >= 0 && index_port[port] != port) {
    int i = find(port, last[index_port[port]]);
    if (i < 0 && regs < MAX_REGISTERS) {
      i = regs++;
      reg[i].data = port;
      reg[i].index = last[index_port[port]];
    }
    if (i >= 0) reg[i].value = value;
    return;
  }
  last[port] = value;
}
