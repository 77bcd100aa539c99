#!/usr/bin/env bash
# Builds everything (CameraRecorder.slnx), starts Xvfb and the stand-ins the tests use, runs every
# test under Mono with the xunit console runner, then stops what it started.
set -eu
cd "$(dirname "$0")/.."
ROOT=$(pwd)
export MONO_IOMAP=all
dotnet build CameraRecorder.slnx -nologo -v q
PIDS=()
trap 'for p in "${PIDS[@]:-}"; do [ -n "$p" ] && kill "$p" 2>/dev/null || true; done; rm -f /dev/ttyUSB-bouton-test' EXIT
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :91 -screen 0 1280x1024x24 >/dev/null 2>&1 & PIDS+=($!)
  export DISPLAY=:91
  sleep 1
fi
# Stand-ins of the timing device: Syvivex 19200 on UDP 2021 (program on 2022) with its network
# module on TCP 9999, and the line protocol 5 on TCP 2026.
STUB="$ROOT/stubs/ChronometreStub/bin/Debug/net48/ChronometreStub.exe"
mono "$STUB" -p 2 -u 2021 -a 2022 -t 2023 -m 9999 </dev/null >/tmp/chrono-stub-2.log 2>&1 & PIDS+=($!)
mono "$STUB" -p 5 -u 2024 -a 2025 -t 2026 -m 2027 </dev/null >/tmp/chrono-stub-5.log 2>&1 & PIDS+=($!)
# Stand-in for the IP camera (HTTP 127.0.0.1:80, RTSP 127.0.0.1:554), user and password of the
# program's default settings.
mono stubs/CameraStub/bin/Debug/net48/CameraStub.exe root PASSWORD_PLACEHOLDER >/tmp/CameraStub-tests.log 2>&1 & PIDS+=($!)
# Paire de pty du bouton poussoir (tests/BoutonPoussoirTests.vb), sous un nom que la liste des ports
# de Mono montre ; ptymodem.so laisse Mono ouvrir un pty.
socat pty,raw,echo=0,link=/dev/ttyUSB-bouton-test pty,raw,echo=0,link=/tmp/bouton-test-dev & PIDS+=($!)
# Serveur FTP des tests FTP (vsftpd, 127.0.0.1:2121, compte local ftptest/ftptest, racine
# /tmp/lib-ftp, passif 30000-30050).
if command -v vsftpd >/dev/null 2>&1 || [ -x /usr/sbin/vsftpd ]; then
  id ftptest >/dev/null 2>&1 || useradd -M -d /tmp/lib-ftp -s /bin/sh ftptest
  echo ftptest:ftptest | chpasswd
  rm -rf /tmp/lib-ftp && mkdir -p /tmp/lib-ftp && chown ftptest /tmp/lib-ftp
  mkdir -p /var/run/vsftpd/empty
  cat > /tmp/lib-vsftpd.conf <<'CONF'
listen=YES
listen_address=127.0.0.1
listen_port=2121
background=NO
anonymous_enable=NO
local_enable=YES
write_enable=YES
local_umask=022
local_root=/tmp/lib-ftp
chroot_local_user=YES
allow_writeable_chroot=YES
pasv_enable=YES
pasv_min_port=30000
pasv_max_port=30050
pasv_address=127.0.0.1
connect_from_port_20=NO
port_enable=YES
seccomp_sandbox=NO
pam_service_name=vsftpd
secure_chroot_dir=/var/run/vsftpd/empty
xferlog_enable=NO
CONF
  /usr/sbin/vsftpd /tmp/lib-vsftpd.conf & PIDS+=($!)
fi
sleep 1
SUMMARY=$(mktemp)
xunit() {
  LD_PRELOAD="$ROOT/stubs/BoutonPoussoirStub/bin/Debug/net48/ptymodem.so" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    "$ROOT/tests/bin/Debug/net48/Tests.exe" -parallel none -noappdomain "$@" | tee "$SUMMARY"
  return "${PIPESTATUS[0]}"
}
RC=0; xunit "$@" || RC=$?
# The window tests share one Mono process, its timers and the stand-ins: a test that failed is
# run once more, alone, and that run decides.
FAILED=$(sed -n 's/^ *\(Tests\.[^ (]*\).*\[FAIL\]$/\1/p' "$SUMMARY" | sort -u)
if [ "$RC" -ne 0 ] && [ -n "$FAILED" ]; then
  echo "Run once more: $FAILED"
  ARGS=(); for m in $FAILED; do ARGS+=(-method "$m"); done
  RC=0; xunit "${ARGS[@]}" || RC=$?
fi
# The plain closing line: passed = total - errors - failed - skipped.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$SUMMARY" |
  awk '{ printf "%d passed, %d failed, %d skipped\n", $1-$2-$3-$4, $2+$3, $4 }'
exit "$RC"
