#!/usr/bin/env bash
# Builds the three programs, ChangeInterval and the stand-ins, installs them into the install
# folder and runs the tests under Xvfb (`--no-tests` skips them). The install folder is
# "c:/program files/j2 retail systems/health" under this folder: with MONO_IOMAP=all that is
# what Mono makes of C:\Program Files\J2 Retail Systems\Health when run from here.
set -euo pipefail
cd "$(dirname "$0")"
install="c:/program files/j2 retail systems/health"
mkdir -p "$install/boards"
for project in DisplayHealth/DisplayHealth.vbproj J2HealthController/J2HealthController.vbproj \
    ChangeInterval/ChangeInterval.vbproj tests/HealthTests.vbproj; do
  dotnet build "$project" -c Release -nologo -v q
done
for program in DisplayHealth J2HealthController ChangeInterval; do
  cp -r "$program"/bin/Release/net48/. "$install"/
done
gcc -shared -fPIC -O2 -Wall -o "$install/libinpout32.so" stubs/inpout32/inpout32.c
# The icons are blank placeholders.
cp DisplayHealth/Resources/blank.ico "$install/h.ico"
cp DisplayHealth/Resources/blank.ico "$install/health.ico"
for table in stubs/boards/*.smbios.hex; do
  xxd -r -p "$table" "$install/boards/$(basename "$table" .hex)"
done
cp stubs/boards/*.ports "$install/boards/"
[ "${1:-}" = --no-tests ] && exit 0

cp "$install/libinpout32.so" tests/bin/Release/net48/
runner=$(find ~/.nuget/packages/xunit.runner.console/2.9.3 -name xunit.console.exe -path '*net472*')
home=$(mktemp -d)
# The tests keep their settings in a registry of their own (Mono's lies under HOME). Some start
# the controller as a program of its own: with -noreset the X server does not reset when the last
# of its clients ends, which would refuse the next one.
HOME="$home" INPOUT32_PORTS="$PWD/tests/ports.txt" MONO_IOMAP=all \
  xvfb-run -a -s "-screen 0 1024x768x24 -noreset" mono "$runner" tests/bin/Release/net48/HealthTests.dll -noshadow -parallel none
