#!/usr/bin/env python3
"""Part of the stand-in Intellect install: writes a Win32 .res file holding one VERSIONINFO
resource, so that the stand-in programs carry the version fields (InternalName, PrivateBuild,
SpecialBuild, ...) that FileVersionInfo reads and that the compiler's own resource cannot set.

usage: versionres.py OUT.res FILEVERSION KEY=VALUE...   (FILEVERSION like 2.5.12.0)
"""
import struct
import sys


def node(key, value=b"", text=True, children=b""):
    """One VERSIONINFO block: header, key, value and children, each aligned to 4 bytes. A text
    value's length counts 16-bit characters, a binary one's bytes."""
    key = (key + "\0").encode("utf-16-le")
    pad = -(6 + len(key)) % 4
    body = value + b"\0" * (-len(value) % 4) + children
    length = 6 + len(key) + pad + len(body)
    value_length = len(value) // 2 if text else len(value)
    return struct.pack("<HHH", length, value_length, int(text)) + key + b"\0" * pad + body


def version_info(file_version, strings):
    parts = [int(p) for p in (file_version.split(".") + ["0"] * 4)[:4]]
    ms, ls = parts[0] << 16 | parts[1], parts[2] << 16 | parts[3]
    fixed = struct.pack("<13I", 0xFEEF04BD, 0x10000, ms, ls, ms, ls, 0x3F, 0, 4, 1, 0, 0, 0)
    table = b"".join(node(k, (v + "\0").encode("utf-16-le")) for k, v in strings.items())
    string_info = node("StringFileInfo", children=node("040904b0", children=table))
    var_info = node("VarFileInfo", children=node("Translation", struct.pack("<HH", 0x0409, 0x04B0), text=False))
    return node("VS_VERSION_INFO", fixed, text=False, children=string_info + var_info)


def main():
    out, file_version = sys.argv[1], sys.argv[2]
    strings = dict(arg.split("=", 1) for arg in sys.argv[3:])
    strings.setdefault("FileVersion", file_version)
    data = version_info(file_version, strings)
    empty = struct.pack("<IIHHHHIHHII", 0, 32, 0xFFFF, 0, 0xFFFF, 0, 0, 0, 0, 0, 0)
    header = struct.pack("<IIHHHHIHHII", len(data), 32, 0xFFFF, 16, 0xFFFF, 1, 0, 0x30, 0x0409, 0, 0)
    with open(out, "wb") as f:
        f.write(empty + header + data + b"\0" * (-len(data) % 4))


if __name__ == "__main__":
    main()
