#!/usr/bin/env bash
# Builds and starts CameraRecorder under Mono, with the stand-ins of the devices that are not here.
# The first start copies 001_CameraRecorder/Settings.xml (camera and devices on 127.0.0.1) into
# the data folder, Mono's CommonApplicationData/Syvivex/CameraRecorder.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build CameraRecorder.slnx -nologo -v q
DATA=/usr/share/Syvivex/CameraRecorder
mkdir -p "$DATA"
[ -f "$DATA/Settings.xml" ] || cp 001_CameraRecorder/Settings.xml "$DATA/Settings.xml"
PIDS=()
trap 'for p in "${PIDS[@]:-}"; do [ -n "$p" ] && kill "$p" 2>/dev/null || true; done; rm -f /dev/ttyUSB-bouton /dev/ttyUSB-chrono' EXIT
# Timing device: Syvivex 19200 on UDP 2009 (program on 2008), network module on TCP 9999, a
# transponder and a photocell passage every 5 s in time of day.
mono stubs/ChronometreStub/bin/Debug/net48/ChronometreStub.exe -p 2 -u 2009 -a 2008 -t 2010 -m 9999 -i 5 -j </dev/null & PIDS+=($!)
# Stand-in for the IP camera (HTTP 127.0.0.1:80, RTSP 127.0.0.1:554), user and password of the
# program's default settings (Parametres.vb).
mono stubs/CameraStub/bin/Debug/net48/CameraStub.exe root PASSWORD_PLACEHOLDER & PIDS+=($!)
# Bouton poussoir : paire de pty (le programme lit /dev/ttyUSB-bouton, un nom que la liste des ports
# de Mono montre, nommé dans Settings.xml) et son stand-in, qui lit ses commandes dans
# /tmp/bouton-cmd (echo p|r|"t 500" > /tmp/bouton-cmd).
socat pty,raw,echo=0,link=/dev/ttyUSB-bouton pty,raw,echo=0,link=/tmp/bouton-dev & PIDS+=($!)
# Chronométreur sur port série (README) : le programme ouvre /dev/ttyUSB-chrono, le stand-in lancé
# avec -s /tmp/chrono-dev écrit sur l'autre bout.
socat pty,raw,echo=0,link=/dev/ttyUSB-chrono pty,raw,echo=0,link=/tmp/chrono-dev & PIDS+=($!)
sleep 0.5
rm -f /tmp/bouton-cmd && mkfifo /tmp/bouton-cmd
mono stubs/BoutonPoussoirStub/bin/Debug/net48/BoutonPoussoirStub.exe /tmp/bouton-dev <>/tmp/bouton-cmd & PIDS+=($!)
# ptymodem.so : Mono 6.8 n'ouvre pas un pty sans lui (lignes modem absentes).
LD_PRELOAD="$PWD/stubs/BoutonPoussoirStub/bin/Debug/net48/ptymodem.so" \
  mono 001_CameraRecorder/src/bin/Debug/net48/CameraRecorder.exe
