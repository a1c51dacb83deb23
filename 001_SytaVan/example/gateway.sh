#!/usr/bin/env bash
# The README example of the gateway: plays a client of Gateway.exe, started as the README says in
# the folder of SBS.exe with the web folder "web". Each request and reply is "<bytes>|<payload>",
# the payload plain or gzip (the reply comes as the request went); the gateway reads the start of
# a frame in one piece, so each frame goes out in one write. Prints each request and reply.
# Usage: gateway.sh <folder of SBS.exe> [port, default 8086]
set -euo pipefail
export LC_ALL=C                        # lengths count bytes
out=$(cd "${1:?usage: gateway.sh <folder of SBS.exe> [port]}" && pwd)
port=${2:-8086}
ver=2017.1                             # the server's: assembly major (23) + 1994, ".1"
tmp=$(mktemp -d); trap 'rm -rf "$tmp"' EXIT

connect() { exec 3<>/dev/tcp/127.0.0.1/"$port"; }
send() {    # one request and its reply on the open connection; "gzip" as $2 sends it gzipped
  local len unzip=cat
  printf '%s' "$1" > "$tmp/p"
  [ "${2:-}" = gzip ] && { gzip -n "$tmp/p"; mv "$tmp/p.gz" "$tmp/p"; unzip=gunzip; }
  { printf '%s|' "$(stat -c %s "$tmp/p")"; cat "$tmp/p"; } > "$tmp/f"
  cat "$tmp/f" >&3
  echo "> $1${2:+ ($2)}"
  IFS= read -r -t 120 -d '|' -u 3 len || { echo "  (no reply)"; return; }
  echo "< $(head -c "$len" <&3 | $unzip | tr -d '\r')"
}
get() {     # an HTTP GET on a connection of its own, which the gateway closes after the answer
  connect
  printf 'GET %s HTTP/1.1\r\nHost: 127.0.0.1\r\n\r\n' "$1" >&3
  echo "> GET $1"
  timeout 30 cat <&3 | tr -d '\r' | sed 's/^/< /'; echo
  exec 3<&-
}
login() { echo "0|LOGIN|$ver $1|admin|admin|DEMO|AZIENDA|DITTA1"; }   # the gateway adds SBC_IP and the session id

echo "== LOGIN through the gateway: it starts an SBS, which stops at the licence check"
connect; send "$(login WIN-EXAMPLE)"; exec 3<&-
echo "== the same LOGIN gzipped"
connect; send "$(login WIN-EXAMPLE)" gzip; exec 3<&-
echo "== a client with an update to take: its session goes on, but its LOGIN has not succeeded, so the administrator's list of connections is refused"
upd=$out/busagg/SBC/Windows
if [ ! -f "$upd/SBCUPGRADE.EXE" ]; then
  mkdir -p "$upd"
  echo '[assembly: System.Reflection.AssemblyFileVersion("2017.1.0.9")] class P { static void Main() {} }' > "$tmp/p.cs"
  mcs -nologo -out:"$upd/SBCUPGRADE.EXE" "$tmp/p.cs"
fi
connect
send "$(login "SBC.EXE:$ver.0.0§§§§§WIN-EXAMPLE")"
send "FRM__MENU_X.1.edEseguiProg.Leave.ADM.5"
send "DISCONNETTI"
exec 3<&-
echo "== a file of the web folder, and a missing one"
mkdir -p "$out/web/docs"
echo "Hello from the web folder" > "$out/web/docs/hello.txt"
get /docs/hello.txt
get /docs/missing.txt
