#!/bin/bash
# Stand-in for KWSETUP's Icacls.bat DIR 1|2 (icacls grants on an application folder): records the
# call; a missing folder fails, as icacls does.
. /Windows/winpath.sh
record "Icacls $*"
[ -d "$(winpath "$1")" ] || exit 2
