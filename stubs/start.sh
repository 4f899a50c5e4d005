#!/usr/bin/env bash
# 代わりのものを作って B2index.exe（src/bin/Debug/net48）の横に置き、Mono で起動する（画面が無ければ Xvfb）。
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
bash "$root/stubs/build.sh"
dotnet build -nologo -v q -clp:ErrorsOnly "$root/src/B2index.vbproj"
bin="$root/src/bin/Debug/net48"
cp -p "$root"/stubs/out/* "$bin/"
export PATH="$bin:$PATH" MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
    exec mono "$bin/B2index.exe" "$@"
fi
exec xvfb-run -a mono "$bin/B2index.exe" "$@"
