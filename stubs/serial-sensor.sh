#!/usr/bin/env bash
# Stand-in for a sensor on a serial line: socat makes a pty at PATH with the sensor program
# (Sensor/Program.cs) playing IMAGE behind it. It runs until killed; the pty stays usable across
# several runs of a caller. Usage: stubs/serial-sensor.sh PATH IMAGE
here=$(cd "$(dirname "$0")" && pwd)
link=$1; image=$(realpath "$2")
exec socat pty,raw,echo=0,link="$link" EXEC:"mono $here/Sensor/bin/Debug/net48/Sensor.exe $image"
