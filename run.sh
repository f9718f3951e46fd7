#!/usr/bin/env bash
# ./run.sh start  installs what KWSETUP needs, builds it, lays the Windows stand-ins in place and
#                 starts KWSETUP.exe on the current DISPLAY.
# ./run.sh test   the same, then runs the tests (tests/KWSETUP.Tests) instead.
set -euo pipefail
cd "$(dirname "$0")"

install() {
    # Debian's own PostgreSQL cluster would take port 5432, which the installed server needs.
    mkdir -p /etc/postgresql-common/createcluster.d
    echo "create_main_cluster = false" > /etc/postgresql-common/createcluster.d/kwsetup.conf
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-runtime mono-devel \
        libmono-system-windows-forms4.0-cil libmono-i18n-cjk4.0-cil fonts-ipafont-gothic \
        xvfb gcc postgresql-15 unixodbc odbc-postgresql
    if command -v pg_lsclusters >/dev/null; then
        pg_lsclusters -h | while read -r ver name port status _; do
            if [ "$status" = online ]; then pg_ctlcluster "$ver" "$name" stop; fi
        done
    fi
}

# build PROJECT: builds it and puts beside its output the kernel32 stand-in and stubs/setup.
build() {
    dotnet build -c Release "$1"
    out=$(dirname "$1")/bin/Release/net48
    gcc -shared -fPIC -O2 -Wall -o "$out/libkernel32.so" stubs/kernel32.c -ldl
    cp -r stubs/setup/. "$out/setup/"
    mkdir -p /Windows
    cp -r stubs/Windows/. /Windows/
    export PATH=/Windows/System32:$PATH MONO_IOMAP=all LD_PRELOAD=$PWD/$out/libkernel32.so
    cd "$out"
}

case ${1:-} in
    start) install; build src/KWSETUP.vbproj; exec mono KWSETUP.exe ;;
    test)
        install
        # The tests start from the shipped settings, kept beside them as kwsetup.ini.orig.
        rm -f tests/KWSETUP.Tests/bin/Release/net48/kwsetup.ini*
        build tests/KWSETUP.Tests/KWSETUP.Tests.vbproj
        exec mono KWSETUP.Tests.exe ;;
    *) echo "usage: $0 start|test" >&2; exit 2 ;;
esac
