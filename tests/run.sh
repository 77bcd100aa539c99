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
# Port série : une paire de pty (socat) sert de câble ; tests/ptymono.c (LD_PRELOAD) y donne à
# Mono des lignes modem muettes, sans quoi Mono refuse d'ouvrir un pty.
PRELOAD=""
if command -v gcc >/dev/null 2>&1 && gcc -shared -fPIC -o /tmp/lib-ptymono.so tests/ptymono.c -ldl; then
  PRELOAD=/tmp/lib-ptymono.so
fi
set -o pipefail
LD_PRELOAD="$PRELOAD" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  "$ROOT/tests/bin/Debug/net48/Tests.dll" -parallel none "$@" | tee /tmp/xunit-summary.txt
# The plain closing line: passed = total - errors - failed - skipped.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/xunit-summary.txt |
  awk '{ printf "%d passed, %d failed, %d skipped\n", $1-$2-$3-$4, $2+$3, $4 }'
