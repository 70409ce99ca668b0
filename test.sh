#!/bin/bash
# Builds everything and runs the tests under Xvfb: DataLog.fdb set up beside them, the board
# stand-in on a pty pair (BOARD_PORT is the program's end, BOARD_LOG what the board prints).
set -e
cd "$(dirname "$0")"
./build.sh
dotnet build tests/Drataza.Tests/Drataza.Tests.vbproj
out=tests/Drataza.Tests/bin/Debug/net48
./setup-db.sh "$out"
dir=$(mktemp -d)
stubs/Board/board.sh "$dir" > "$dir/board.log" &
board=$!
trap 'kill $board 2>/dev/null' EXIT
for i in $(seq 50); do grep -q "slave 1" "$dir/board.log" 2>/dev/null && break; sleep 0.1; done
BOARD_PORT="$dir/port" BOARD_LOG="$dir/board.log" xvfb-run -a -s "-screen 0 1280x1024x24" \
    env LD_PRELOAD="$PWD/stubs/ptyshim/ptyshim.so" mono "$out/xunit.console.exe" "$out/Drataza.Tests.dll" "$@"
