#!/bin/sh
# Installs what the program, its stand-ins and its tests need, from Debian's packages (run as root).
# The dotnet SDK, which builds the projects, is taken as already installed.
set -e
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb xauth socat gcc libc6-dev \
    firebird3.0-server firebird3.0-utils
