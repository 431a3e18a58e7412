#!/usr/bin/env bash
# Builds the stand-ins for the native numerical engine into OUTDIR, each as one ELF shared
# object named exactly as the P/Invoke import string: TGF_PV.dll and BRAVAREN_PV.dll; and the
# OpenCRG stand-in (stubs/OpenCRG) as libOpenCRG.so.
# Usage: stubs/native.sh OUTDIR
set -euo pipefail
out="${1:?usage: native.sh OUTDIR}"
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
cc="${CC:-$(command -v gcc || command -v cc)}"
mkdir -p "$out"
"$cc" -O2 -shared -fPIC -fvisibility=hidden -o "$out/TGF_PV.dll" "$here"/TGF_PV/*.c -lm
"$cc" -O2 -shared -fPIC -fvisibility=hidden -o "$out/BRAVAREN_PV.dll" "$here"/BRAVAREN_PV/*.c "$here/TGF_PV/common.c" -lm
# The OpenCRG stand-in, under the name .NET looks for when 018 imports "OpenCRG".
"$cc" -O2 -shared -fPIC -fvisibility=hidden -o "$out/libOpenCRG.so" "$here"/OpenCRG/*.c -lm
