#!/usr/bin/env bash
# Starts the program: builds it, makes its databases from the shipped SQL when they are absent,
# and runs it under Mono (under Xvfb where there is no display). Arguments go to the program.
set -e
root="$(cd "$(dirname "$0")" && pwd)"
dotnet build "$root/HL7Reader/src/HL7Reader.vbproj" -nologo -v q
out="$root/HL7Reader/src/bin/Debug/net48"
[ -f "$out/emarc.db" ] || sqlite3 "$out/emarc.db" < "$root/HL7Reader/src/Database/emarc.sql"
[ -f "$out/phinmsq.db" ] || sqlite3 "$out/phinmsq.db" < "$root/HL7Reader/src/Database/phinmsq.sql"
# The program runs in its folder, which holds the PHINMS queue's folders (archivefolder and
# filereceivefolderpath in myconfig.cfg name them relative to it); a file argument is made full.
mkdir -p "$out/archive" "$out/receive"
if [ -e "${1:-}" ]; then set -- "$(realpath "$1")" "${@:2}"; fi
cd "$out"
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then exec mono "$out/HL7Reader.exe" "$@"; fi
exec xvfb-run -a mono "$out/HL7Reader.exe" "$@"
