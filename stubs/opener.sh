#!/bin/sh
# ファイルに関連付けられたプログラムの代わり（shell32 FindExecutable が返し、F_OpenFile が起動する）: ファイルをデスクトップの xdg-open に渡す。
# STUB_OPEN_LOG があれば、そのファイルに開いたファイル名を 1 行ずつ書き足す（テストが起動を確かめる）。
file=$(printf '%s' "$1" | tr '\\' '/')
[ -n "$STUB_OPEN_LOG" ] && printf '%s\n' "$file" >> "$STUB_OPEN_LOG"
if command -v xdg-open >/dev/null 2>&1; then
    exec xdg-open "$file"
fi
echo "opener.sh: ファイルを開くプログラム（xdg-open）がありません: $file" >&2
exit 1
