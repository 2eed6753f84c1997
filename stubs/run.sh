#!/usr/bin/env bash
# Builds and runs all tests, or starts the program, with its stand-ins (run as root; see README):
#   run.sh test
#   run.sh start [/S:AUTO | /S:ARCHIVE | /S:TABLESPACE]
# PostgreSQL plays the Oracle server (oracle-pg.sh: database orcl, login scott/tiger). SendMail's host
# is pointed at 127.0.0.1 by a hosts file bound over /etc/hosts in this command's own mount namespace
# only, where SmtpReceiver takes the mail over TLS with a certificate trusted there only. The Explorer
# stand-in comes first on PATH. Without a DISPLAY the window opens on Xvfb.
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
if [ "${1:-}" != --inside ]; then
  bash "$top/stubs/oracle-pg.sh" orcl scott tiger
  exec unshare -m bash "$0" --inside "$@"
fi
shift
mode=${1:-}
shift || true
tmp=$(mktemp -d)
cat /etc/hosts "$top/stubs/hosts" > "$tmp/hosts"
mount --bind "$tmp/hosts" /etc/hosts
# SmtpReceiver's certificate for that host, which Mono trusts in this namespace only: a copy of its
# trusted roots with the certificate added, bound over the machine's.
host=$(awk '!/^#/ { print $2 }' "$top/stubs/hosts")
openssl req -x509 -newkey rsa:2048 -nodes -days 2 -subj "/CN=$host" -addext "subjectAltName=DNS:$host" \
  -keyout "$tmp/smtp.key" -out "$tmp/smtp.crt" 2> /dev/null
openssl pkcs12 -export -passout pass: -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 \
  -inkey "$tmp/smtp.key" -in "$tmp/smtp.crt" -out "$tmp/smtp.pfx"
export SMTP_CERTIFICATE="$tmp/smtp.pfx"
trust=/usr/share/.mono/new-certs/Trust
mkdir -p "$trust" "$tmp/trust"
cp -r "$trust/." "$tmp/trust"
cp "$tmp/smtp.crt" "$tmp/trust/$(openssl x509 -hash -noout -in "$tmp/smtp.crt").0"
mount --bind "$tmp/trust" "$trust"
export PATH="$top/stubs/explorer:$PATH"
# What this command starts in the background ends with it.
background=()
trap 'kill "${background[@]}" 2> /dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
  # Xvfb writes its display number once it takes connections.
  Xvfb -displayfd 3 -screen 0 1280x800x24 -nolisten tcp 3> "$tmp/display" 2> /dev/null &
  background+=($!)
  until [ -s "$tmp/display" ]; do sleep 0.1; done
  export DISPLAY=":$(cat "$tmp/display")"
fi

case "$mode" in
  test)
    # The settings the tests save stay out of the user's own.
    export XDG_CONFIG_HOME="$tmp/config"
    set +e
    dotnet test "$top/tests/braviNex.Tests.vbproj" "$@" 2>&1 | tee "$tmp/test.log"
    rc=${PIPESTATUS[0]}
    sed -nE 's/.*Failed: +([0-9]+), Passed: +([0-9]+).*/\2 passed, \1 failed/p' "$tmp/test.log" | tail -n 1
    exit "$rc"
    ;;
  start)
    dotnet build "$top/src/braviNex.vbproj" -v q -nologo
    dotnet build "$top/stubs/SmtpReceiver/SmtpReceiver.vbproj" -v q -nologo
    mono "$top/stubs/SmtpReceiver/bin/Debug/net48/SmtpReceiver.exe" "${MAIL_DIR:-/tmp/braviNex-mail}" &
    background+=($!)
    mono "$top/src/bin/Debug/net48/braviNex.exe" "$@"
    ;;
  *)
    echo "usage: run.sh test | run.sh start [/S:AUTO | /S:ARCHIVE | /S:TABLESPACE]" >&2
    exit 2
    ;;
esac
