#!/bin/bash
# Part of the PostgreSQL installer stand-in, laid in C:\PostgreSQL\9.6\bin (here
# /PostgreSQL/9.6/bin) under several names:
#   psql.exe, pg_restore.exe  Debian's tool against localhost:5432, with the path arguments
#                             mended and the password file that Windows' libpq reads from the
#                             user's AppData\Roaming\postgresql\pgpass.conf;
#   uninstall-postgresql.exe  stops the server and removes C:\PostgreSQL\9.6;
#   pgsql.sh start|stop       starts or stops the server of data\ (net.exe calls this);
#   pgsql.sh initdb ARGS      Debian's initdb (the installer calls this).
# The server and initdb run as the user postgres, since initdb refuses root.
. /Windows/winpath.sh
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
root=/PostgreSQL/9.6
as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
server() { as_postgres "$pgbin/pg_ctl" -D "$root/data" -w "$@" >/dev/null; }

case $(basename "$0") in
    psql.exe | pg_restore.exe)
        tool=$(basename "$0" .exe)
        args=()
        for arg in "$@"; do
            case $arg in
                -*) ;;
                [A-Za-z]:* | */*) arg=$(winpath "$arg") ;;
            esac
            args+=("$arg")
        done
        pass=/Users/$(id -un)/AppData/Roaming/postgresql/pgpass.conf
        copy=""
        if [ -f "$pass" ]; then
            copy=$(mktemp)
            install -m 600 "$pass" "$copy"
            export PGPASSFILE=$copy
        fi
        "$pgbin/$tool" -h localhost -p 5432 -w "${args[@]}"
        rc=$?
        [ -n "$copy" ] && rm -f "$copy"
        exit $rc ;;
    uninstall-postgresql.exe)
        server -m fast stop
        rm -rf "$root" ;;
    *)
        case $1 in
            start) server -l "$root/data/server.log" -o "-k ''" start ;;
            stop) server -m fast stop ;;
            initdb) shift; as_postgres "$pgbin/initdb" "$@" ;;
            *) exit 2 ;;
        esac ;;
esac
