#!/bin/bash
# Builds MailMgr (with its native stand-in) and starts it under Mono; under Xvfb when there is no display.
set -e
cd "$(dirname "$0")"
dotnet build -v q -nologo 006_Telsano/src/App.vbproj
export MONO_IOMAP=all
exe=006_Telsano/src/bin/Debug/net48/MailMgr.exe
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$exe" "$@"
fi
exec mono "$exe" "$@"
