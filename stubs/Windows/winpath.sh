# Shared helper of the Windows stand-ins, sourced by them. Mono drops every backslash outside
# quotes from a program's arguments, so C:\KLWEB\KLWORK arrives as C:KLWEBKLWORK and
# /app/setup\kwdb\x as /app/setupkwdbx. winpath turns such an argument back into the path it named
# by matching it against the folders on disk: from / after a drive letter (drive C: is the root
# here), else from its longest existing prefix. A last part that does not exist yet stays as the
# new name in the deepest folder matched. record notes a stand-in's call in /Windows/calls.log.

record() { printf '%s\n' "$*" >> /Windows/calls.log; }

# winpath_in DIR REST: the path under DIR that REST names with its separators dropped.
winpath_in() {
    local dir=$1 rest=$2 entry best="" found
    [ -z "$rest" ] && { printf '%s\n' "$dir"; return; }
    [ -e "$dir/$rest" ] && { printf '%s\n' "$dir/$rest"; return; }
    for entry in "$dir"/*/; do
        entry=$(basename "$entry")
        case $rest in
            "$entry"?*)
                found=$(winpath_in "$dir/$entry" "${rest#"$entry"}")
                [ -e "$found" ] && { printf '%s\n' "$found"; return; }
                [ ${#entry} -gt ${#best} ] && best=$entry ;;
        esac
    done
    if [ -n "$best" ]; then winpath_in "$dir/$best" "${rest#"$best"}"; else printf '%s\n' "$dir/$rest"; fi
}

winpath() {
    local arg=${1//\\//} prefix
    case $arg in
        [A-Za-z]:*) arg=${arg#??}; winpath_in "" "${arg#/}"; return ;;
    esac
    [ -e "$arg" ] && { printf '%s\n' "$arg"; return; }
    prefix=$arg
    while [ -n "$prefix" ] && [ ! -d "$prefix" ]; do prefix=${prefix%?}; done
    winpath_in "${prefix%/}" "${arg#"$prefix"}"
}
