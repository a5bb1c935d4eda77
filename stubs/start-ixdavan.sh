#!/usr/bin/env bash
# Starts GaldaRo Server (IxdaVan) under Mono from a working folder that holds the files its Windows
# paths name, laid out from the shipped defaults where missing. Start the licence server first:
#   mono stubs/LicenseServer/bin/Debug/net48/LicenseServer.exe http://127.0.0.1:8089/ &
# Usage: stubs/start-ixdavan.sh [working folder]   (without a display, run it under xvfb-run -a)
set -euo pipefail
stubs="$(cd "$(dirname "$0")" && pwd)"
bin="$stubs/../IxdaVan/src/bin/Debug/net48"
work="${1:-$HOME/galdaro}"
mkdir -p "$work" && cd "$work"
[ -e 'C:\Users\Public\Documents\Conf.accdb' ] || cp "$bin/Conf.accdb" 'C:\Users\Public\Documents\Conf.accdb'
[ -e 'C:\Users\Public\Documents\log\ConfigConModBus.cfg' ] || cp "$bin/ConfigConModBus.cfg" 'C:\Users\Public\Documents\log\ConfigConModBus.cfg'
# CylaRa reads inst.xml and IxdaVan Inst.xml: one file on Windows, here a link.
[ -e 'C:\inetpub\wwwroot\App_Data\Inst.xml' ] && [ ! -e 'C:\inetpub\wwwroot\App_Data\inst.xml' ] && ln -s 'C:\inetpub\wwwroot\App_Data\Inst.xml' 'C:\inetpub\wwwroot\App_Data\inst.xml'
export LANG="${LANG:-es_ES.UTF-8}" FCM_OUTBOX="${FCM_OUTBOX:-$work/fcm-outbox}"
# lets SerialPort open the meters' stand-in (stubs/Serial) at the port ConfigConModBus.cfg names
export LD_PRELOAD="$stubs/Serial/bin/libptyserial.so"
exec mono "$bin/IxdaVan.exe"
