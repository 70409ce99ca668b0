#!/bin/sh
# Builds and starts the program: DataLog.fdb set up, under Xvfb where there is no display. The pty
# preload library lets it open the board stand-in's pty (stubs/Board/board.sh) as its COM Port.
set -e
cd "$(dirname "$0")"
./build.sh
./setup-db.sh
cd src/bin/Debug/net48
shim="$OLDPWD/stubs/ptyshim/ptyshim.so"
if [ -n "$DISPLAY" ]; then
    exec env LD_PRELOAD="$shim" mono Drataza.exe
fi
exec xvfb-run -a -s "-screen 0 1280x1024x24" env LD_PRELOAD="$shim" mono Drataza.exe
