#!/bin/bash
# Starts the board stand-in on a pseudo-terminal pair made by socat: the board answers on DIR/board,
# the program opens DIR/port (type it as COM Port). Prints the board's table after each write.
# Usage: stubs/Board/board.sh [DIR, default /tmp/drataza]   (build it first: ./start.sh or ./test.sh)
dir=${1:-/tmp/drataza}
mkdir -p "$dir"
socat pty,raw,echo=0,link="$dir/board" pty,raw,echo=0,link="$dir/port" &
socat_pid=$!
for i in $(seq 50); do [ -e "$dir/port" ] && break; sleep 0.1; done
mono "$(dirname "$0")/bin/Debug/net48/Board.exe" "$dir/board" &
board_pid=$!
trap 'kill $board_pid $socat_pid 2>/dev/null' EXIT INT TERM
echo "board: type $dir/port as COM Port"
wait $board_pid
