#!/usr/bin/env bash
# stubs/ の代わりのもの（.so、COM の DLL、起動されるスクリプト）を stubs/out/ に作る。
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p out
for lib in kernel32 shell32 CodeConvert; do
    gcc -shared -fPIC -O2 -Wall -o "out/lib$lib.so" "$lib.c"
done
cp opener.sh notepad.exe out/
dotnet build -nologo -v q -c Release com/ComStubs.vbproj -o out
rm -f out/*.pdb
