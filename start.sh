#!/bin/bash
# Builds the program and the SmartSDR stand-in, then starts both, under Xvfb where no display is
# set. The commands typed here go to the stand-in; "quit" ends it, Exit in the label window's
# right-click menu ends the program.
set -e
cd "$(dirname "$0")"
dotnet build stubs/SmartSDR/SmartSDR.vbproj -v q
dotnet build projSDRSliceLabel/projSDRSliceLabel.vbproj -v q
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:99
  Xvfb $DISPLAY -screen 0 1280x1024x24 &
  trap "kill $!" EXIT
fi
(sleep 2; mono projSDRSliceLabel/bin/Debug/net48/projSDRSliceLabel.exe) &
stubs/SmartSDR/bin/Debug/net48/SmartSDR
wait
