#!/usr/bin/env bash
# Creates in <outdir>, the folder of SBS.exe, the profile <profile>.cfg (default DEMO) and its two
# SQLite databases, arcproc.db (procedures) and azienda.db (company database AZIENDA, with company DITTA1), for
# this machine. Needs the sqlite3 command (Debian package sqlite3). Usage: create.sh <outdir> [profile]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
out=$(cd "${1:?usage: create.sh <outdir> [profile]}" && pwd)
profile=${2:-DEMO}; profile=${profile^^}  # SBS upper-cases it to find <profile>.cfg for updates
pc=$(uname -n); pc=${pc%%.*}            # as Mono's Environment.MachineName gives it
q() { printf "'%s'" "${1//\'/\'\'}"; }  # an SQL string literal

rm -f "$out/arcproc.db" "$out/azienda.db"
mkdir -p "$out/Rpt" "$out/Office" "$out/ASC" "$out/busagg/SBC/Windows" "$out/busagg/SBC/Android"
tpl=$(<"$here/profile.cfg")
printf '%s' "${tpl//@DIR@/$out}" > "$out/$profile.cfg"   # no line end: the code reads the whole text
sqlite3 -bail "$out/arcproc.db" <<SQL
.parameter init
.parameter set @pc "$(q "$pc")"
.parameter set @dir "$(q "$out")"
.parameter set @profile "$(q "$profile")"
.read '$here/arcproc.sql'
SQL
sqlite3 -bail "$out/azienda.db" ".read '$here/azienda.sql'"
echo "created $out/$profile.cfg, $out/arcproc.db, $out/azienda.db for machine $pc"
