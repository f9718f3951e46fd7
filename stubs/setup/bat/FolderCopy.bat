#!/bin/bash
# Stand-in for KWSETUP's FolderCopy.bat SRC DEST (a robocopy of the folder tree): copies SRC into
# DEST. Exit codes as robocopy's: 1 files copied, 16 nothing could be copied.
. /Windows/winpath.sh
src=$(winpath "$1") dest=$(winpath "$2")
[ -d "$src" ] || exit 16
mkdir -p "$dest" && cp -a "$src/." "$dest/" || exit 16
exit 1
