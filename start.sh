#!/usr/bin/env bash
# Starts Nationwide OFX Converter under Mono, arguments passed on (/min starts it in the tray).
# Builds if needed, and first starts what the program expects of a Windows host, from stubs/:
# the vendor's site (reached through http_proxy), .ofx opened by the money-program stand-in,
# the HKCU ...\CurrentVersion\Run key, the common app-data "galriNor" folder, and, with no
# DISPLAY, an Xvfb screen with a tray at the form's 120 dpi.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
dotnet build "$here/src" -nologo -v quiet >/dev/null
dotnet build "$here/stubs" -nologo -v quiet >/dev/null
stub="$here/stubs/bin/Debug/net48/VendorStub.exe"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true' EXIT
if [ -z "${DISPLAY:-}" ]; then
  n=90
  while [ -e "/tmp/.X11-unix/X$n" ] || [ -e "/tmp/.X$n-lock" ]; do n=$((n + 1)); done
  Xvfb ":$n" -noreset -screen 0 1280x1024x24 >/dev/null 2>&1 & pids+=($!)
  export DISPLAY=":$n"
  until [ -e "/tmp/.X11-unix/X$n" ]; do sleep 0.1; done
  echo "Xft.dpi: 120" | xrdb -merge
  trayer >/dev/null 2>&1 & pids+=($!)
fi
export MONO_IOMAP=all
# Mono's common application data folder; the product's installer makes galriNor there on Windows.
mkdir -p /usr/share/galriNor
mono "$stub" register
port="${VENDOR_STUB_PORT:-18080}"
mono "$stub" serve "$port" "$here/stubs/Versions.txt" & pids+=($!)
export http_proxy="http://127.0.0.1:$port"
mono "$here/src/bin/Debug/net48/NationwideOFXConverter.exe" "$@"
