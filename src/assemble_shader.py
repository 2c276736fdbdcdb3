#!/usr/bin/env python3
"""Assembles TiltEffect's pixel shader, since fxc (Windows SDK) cannot be had on Linux.

Usage: python3 src/assemble_shader.py src/TiltEffect.asm src/TiltEffect.ps

Calls MOJOSHADER_assemble in Debian's libmojoshader0 through ctypes. Prints each error the
assembler reports and exits 1, else writes the bytecode. The assembler does not check every ps_2_0
rule that Direct3D enforces on Windows, so shader_check.py in the shared folder checks the result.
"""
import ctypes, sys


class Error(ctypes.Structure):
    _fields_ = [("error", ctypes.c_char_p), ("filename", ctypes.c_char_p), ("position", ctypes.c_int)]


class ParseData(ctypes.Structure):
    # Only the leading fields are read; the output is bytecode, so it is not taken as a C string.
    _fields_ = [("error_count", ctypes.c_int), ("errors", ctypes.POINTER(Error)), ("profile", ctypes.c_char_p),
                ("output", ctypes.POINTER(ctypes.c_char)), ("output_len", ctypes.c_int)]


source_path, output_path = sys.argv[1], sys.argv[2]
mojoshader = ctypes.CDLL("libmojoshader.so.0")
mojoshader.MOJOSHADER_assemble.restype = ctypes.POINTER(ParseData)
source = open(source_path, "rb").read()
result = mojoshader.MOJOSHADER_assemble(source_path.encode(), source, len(source), None, 0, None, 0, None, 0,
                                        None, None, None, None, None).contents
for i in range(result.error_count):
    error = result.errors[i]
    print(f"{source_path}:{error.position}: {error.error.decode()}", file=sys.stderr)
if result.error_count:
    sys.exit(1)
with open(output_path, "wb") as output:
    output.write(result.output[:result.output_len])
