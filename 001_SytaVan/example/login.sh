#!/usr/bin/env bash
# The README example: plays the client of SBS. It starts SBS.exe from its output folder (where
# 001_SytaVan/db/create.sh has made the DEMO profile and its databases), writes framed requests
# "<length>.<payload>" on its standard input and prints the framed replies. A LOGIN that fails
# ends SBS, so each case starts its own SBS. Usage: login.sh <folder of SBS.exe>
set -euo pipefail
export LC_ALL=C.UTF-8 MONO_IOMAP=all   # lengths count characters; the code's paths use "\"
out=$(cd "${1:?usage: login.sh <folder of SBS.exe>}" && pwd)
ver=2017.1                             # the server's: assembly major (23) + 1994, ".1"

start() {   # SBS watches its parent every 2 s: here a sleep, which stop() ends
  sleep 600 & parent=$!
  coproc SBS { cd "$out" && exec xvfb-run -a mono SBS.exe SBS_PID:$parent SOCK_IP:127.0.0.1 \
    SOCK_PORT:8085 VISSTUDIO:0 WEBDIR:"$out" 2>/dev/null; }
  sbs=$SBS_PID
}
send() {    # one request and its reply
  local len reply=""
  printf '%s.%s' "${#1}" "$1" >&"${SBS[1]}"
  IFS= read -r -t 120 -d . -u "${SBS[0]}" len || { echo "  (no reply)"; return; }
  len=${len//[^0-9]/}   # Mono starts SBS's output with a byte-order mark
  if (( len > 0 )); then IFS= read -r -t 120 -N "$len" -u "${SBS[0]}" reply; fi
  echo "> $1"
  if (( len > 200 )); then echo "< $len characters: $(printf '%s' "${reply:0:40}" | cat -v) ..."
  else echo "< $len.${reply//$'\r'/}"; fi
}
stop() {    # waits for SBS to end (ending its parent first when asked) and prints its exit code
  local rc=0
  [ "${1:-}" = parent ] && kill "$parent"
  wait "$sbs" || rc=$?
  kill "$parent" 2>/dev/null || true
  echo "  SBS exit code $rc"
}
login() { echo "0|LOGIN|$ver $1|admin|admin|$2|SBC_IP:127.0.0.1|$3"; }

echo "== no arguments"
(cd "$out" && xvfb-run -a mono SBS.exe) && echo "  SBS exit code 0"
echo "== LOGIN with fields missing (no database, no company)"
start; send "$(login WIN-EXAMPLE DEMO 1)"; stop
echo "== LOGIN on a profile that does not exist"
start; send "$(login WIN-EXAMPLE "NESSUNO|AZIENDA|DITTA1" 2)"; stop
echo "== LOGIN with another major version"
start; send "$(login WIN-EXAMPLE "DEMO|AZIENDA|DITTA1" 3 | sed "s/|$ver /|2016.1 /")"; stop
echo "== LOGIN on the shipped profile: it stops at the licence check"
start; send "$(login WIN-EXAMPLE "DEMO|AZIENDA|DITTA1" 4)"; stop
echo "== a client update in BusAggDir, its download, KILL"
upd=$out/busagg/SBC/Windows
mkdir -p "$upd"
echo '[assembly: System.Reflection.AssemblyFileVersion("2017.1.0.9")] class P { static void Main() {} }' > "$upd/p.cs"
mcs -nologo -out:"$upd/SBCUPGRADE.EXE" "$upd/p.cs" && rm "$upd/p.cs"
start
send "$(login "SBC.EXE:$ver.0.0§§§§§WIN-EXAMPLE" "DEMO|AZIENDA|DITTA1" 5)"
send "GET_SBC_AGG:DEMO:SBC.EXE"
send "KILL"
stop parent
