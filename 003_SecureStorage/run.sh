#!/bin/sh
# Starts SecureStorage with the locker stand-in on a pseudo-terminal (README "Start SecureStorage").
# The pty's link is named after E_Locker.exe.config's SerialPortName (COM1 as shipped; the USB port
# the program sets) in Secu2, E_Locker's working folder; Secu1 gets a link of its config's port name.
cd "$(dirname "$0")/src/bin/Debug/net48" || exit 1
R=$(cd ../../../../.. && pwd)
STATE=${1:-$PWD/LockerState.txt}
[ -f "$STATE" ] || printf 'clock=0\nserial=SN0001\ncompany=0x12AB\nidmode=0\nidsize=8\n' > "$STATE"
port() { sed -n '/name="SerialPortName"/,/<\/value>/s#.*<value>\(.*\)</value>.*#\1#p' "$1/E_Locker.exe.config"; }
P2=$(port Secu2)
P1=$(port Secu1)
rm -f "Secu2/$P2" "Secu1/$P1"
(cd Secu2 && exec socat pty,link="$P2",raw,echo=0 EXEC:"mono $R/stubs/LockerStandIn/bin/Debug/net48/LockerStandIn.exe $STATE") &
S=$!
trap 'kill $S' EXIT
for i in 1 2 3 4 5 6 7 8 9 10; do [ -e "Secu2/$P2" ] && break; sleep 0.5; done
ln -sf "$(cd Secu2 && readlink "$P2")" "Secu1/$P1"
FONTCONFIG_FILE=$R/003_SecureStorage/fonts.conf LD_PRELOAD=$R/stubs/native/libmonohelper.so MONO_IOMAP=all mono SecureStorage.exe
