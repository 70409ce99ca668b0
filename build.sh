#!/bin/sh
# Builds the program, the board stand-in and the pty preload library.
set -e
cd "$(dirname "$0")"
dotnet build src/Drataza.vbproj
dotnet build stubs/Board/Board.vbproj
gcc -shared -fPIC -o stubs/ptyshim/ptyshim.so stubs/ptyshim/ptyshim.c -ldl
