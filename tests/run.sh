#!/usr/bin/env bash
# Builds everything (CameraRecorder.slnx), starts Xvfb and the stand-ins the tests use, runs every
# test under Mono with the xunit console runner, then stops what it started.
set -eu
cd "$(dirname "$0")/.."
ROOT=$(pwd)
export MONO_IOMAP=all
dotnet build CameraRecorder.slnx -nologo -v q
PIDS=()
trap 'for p in "${PIDS[@]:-}"; do [ -n "$p" ] && kill "$p" 2>/dev/null || true; done' EXIT
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :91 -screen 0 1280x1024x24 >/dev/null 2>&1 & PIDS+=($!)
  export DISPLAY=:91
  sleep 1
fi
# Paire de pty du bouton poussoir (tests/BoutonPoussoirTests.vb) ; ptymodem.so laisse Mono ouvrir un pty.
socat pty,raw,echo=0,link=/tmp/bouton-test-tty pty,raw,echo=0,link=/tmp/bouton-test-dev & PIDS+=($!)
sleep 0.5
set -o pipefail
LD_PRELOAD="$ROOT/stubs/BoutonPoussoirStub/bin/Debug/net48/ptymodem.so" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  "$ROOT/tests/bin/Debug/net48/Tests.dll" -parallel none "$@" | tee /tmp/xunit-summary.txt
# The plain closing line: passed = total - errors - failed - skipped.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/xunit-summary.txt |
  awk '{ printf "%d passed, %d failed, %d skipped\n", $1-$2-$3-$4, $2+$3, $4 }'
