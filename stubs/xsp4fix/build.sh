#!/bin/bash
# Makes a copy of Debian's xsp4.exe that starts on Mono 6.8 (see XspTlsShim.cs) in folder $1.
set -e
out=$1; here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$out"
cecil=$(ls /usr/lib/mono/gac/Mono.Cecil/0.11.*/Mono.Cecil.dll | head -1)
mcs -nologo -target:library -out:"$out/XspTlsShim.dll" "$here/XspTlsShim.cs"
mcs -nologo -r:"$cecil" -out:"$out/patch.exe" "$here/patch.cs"
MONO_PATH=$(dirname "$cecil") mono "$out/patch.exe" /usr/lib/mono/4.5/xsp4.exe "$out"
