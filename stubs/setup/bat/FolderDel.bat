#!/bin/bash
# Stand-in for KWSETUP's FolderDel.bat DIR: deletes the folder and everything in it.
. /Windows/winpath.sh
rm -rf "$(winpath "$1")"
