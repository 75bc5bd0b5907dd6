#!/bin/sh
# Builds the stand-ins for Windows' DLLs (see winapi.c) into this folder.
set -e
cd "$(dirname "$0")"
for dll in shell32 user32 kernel32 comctl32 gdi32; do
    gcc -shared -fPIC -O2 -Wall -o "lib$dll.so" winapi.c -ldl
done
# BitmapCursor imports "USER32.DLL" and "GDI32.DLL"; Mono looks for those spellings as
# libUSER32.DLL.so and libGDI32.DLL.so (its own map sends only the lower-case gdi32 to libgdiplus).
ln -sf libuser32.so libUSER32.DLL.so
ln -sf libgdi32.so libGDI32.DLL.so
