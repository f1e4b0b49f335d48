#!/usr/bin/env bash
# Starts a program, as a user would, on the board of one model (run build.sh first):
#   bash run.sh controller MODEL   the tray controller, with Debian's trayer as the system tray
#   bash run.sh display MODEL      DisplayHealth, the model's status window
# MODEL is 225, 520, 560, 580, 615, 630, 650 or 680: the board's files in stubs/boards feed the
# stand-ins for WMI (SMBIOS_TABLE) and inpout32.dll (INPOUT32_PORTS). Without a display it
# starts Xvfb on :99.
set -euo pipefail
cd "$(dirname "$0")"
program=${1:?controller or display}
model=${2:?a model: 225, 520, 560, 580, 615, 630, 650 or 680}
install="c:/program files/j2 retail systems/health"
boards="$PWD/$install/boards"
export SMBIOS_TABLE=$(ls "$boards"/*"$model"*.smbios)
export INPOUT32_PORTS=$(ls "$boards"/*"$model"*.ports 2>/dev/null || true)
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &
  export DISPLAY=:99
  sleep 1
fi
case $program in
  controller)
    trayer --edge top --align right --widthtype request --height 24 &
    trap 'kill $! 2>/dev/null' EXIT
    mono "$install/J2HealthController.exe" ;;
  display)
    # DisplayHealth reads the interval that the controller stores on its first start; where the
    # controller never ran, the controller's default of 5 seconds is stored first.
    settings="$HOME/.config/registry/HKEY_CURRENT_USER/software/norvora health"
    if [ ! -e "$settings/interval" ]; then
      mkdir -p "$settings"
      printf 5 > "$settings/interval"
    fi
    mono "$install/DisplayHealth.exe" ;;
esac
