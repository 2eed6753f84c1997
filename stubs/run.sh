#!/usr/bin/env bash
# Builds and runs all tests, or starts the program, with its stand-ins (run as root; see README):
#   run.sh test
#   run.sh start [/S:AUTO | /S:ARCHIVE | /S:TABLESPACE]
# PostgreSQL plays the Oracle server (oracle-pg.sh: database orcl, login scott/tiger). SendMail's host
# is pointed at 127.0.0.1 by a hosts file bound over /etc/hosts in this command's own mount namespace
# only, where SmtpReceiver takes the mail. The Explorer stand-in comes first on PATH. Without a
# DISPLAY the window opens on Xvfb.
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
