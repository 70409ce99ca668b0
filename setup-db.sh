#!/bin/sh
# Sets up DataLog.fdb for the built program (run as root): starts the Firebird 3 server from Debian's
# package, sets SYSDBA's password to the one the program uses, and creates the database with the
# schema of src/DataLog.sql where the program opens it: "<program folder>\DataLog.fdb". On Linux the
# backslash is part of the file name, so that is a file named "<last folder>\DataLog.fdb" in the
# folder above. An existing database is left alone.
# Usage: ./setup-db.sh [program folder, default src/bin/Debug/net48]
set -e
top=$(cd "$(dirname "$0")" && pwd)
dir=$(cd "${1:-$top/src/bin/Debug/net48}" && pwd)
db="$dir\\DataLog.fdb"
if ! pgrep -x firebird >/dev/null; then
    # The security database is opened without a server, so this runs before the server starts.
    echo "create or alter user SYSDBA password 'masterkey'; commit;" |
        isql-fb -q -user SYSDBA /var/lib/firebird/3.0/system/security3.fdb
    /usr/sbin/fbguard -daemon -forever
    for i in $(seq 50); do pgrep -x firebird >/dev/null && break; sleep 0.1; done
fi
if [ ! -e "$db" ]; then
    { echo "create database 'localhost:$db' user 'SYSDBA' password 'masterkey';"; cat "$top/src/DataLog.sql"; } | isql-fb -q -bail
fi
