#!/usr/bin/env bash
# Installs the machine packages the project needs (Mono, Xvfb, socat, mosquitto clients, a C
# compiler for the serial preload library) and restores the NuGet packages.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v socat >/dev/null || ! command -v mosquitto_sub >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth socat mosquitto mosquitto-clients gcc locales >/dev/null
fi
if ! locale -a | grep -qi '^es_ES.utf8$'; then
  sed -i 's/^# *es_ES.UTF-8 UTF-8/es_ES.UTF-8 UTF-8/' /etc/locale.gen && locale-gen >/dev/null
fi
# the preload library that lets Mono's SerialPort open the serial stand-in's pseudo-terminal
mkdir -p stubs/Serial/bin && gcc -shared -fPIC -O2 -o stubs/Serial/bin/libptyserial.so stubs/Serial/ptyserial.c -ldl
dotnet restore GaldaRo.slnx
