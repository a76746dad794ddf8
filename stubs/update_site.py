#!/usr/bin/env python3
"""Stand-in for the update site that ServerUrl names; not that site.
Writes FOLDER/UpdateList.xml, in the form the updater reads, listing every other file of FOLDER (an exe with
its file version, any other file with an empty version; each with its length and its date), then serves
FOLDER over HTTP on 127.0.0.1 with python3's http.server.
Usage: python3 stubs/update_site.py FOLDER [PORT]"""
import datetime, functools, http.server, os, struct, sys
from xml.sax.saxutils import escape


def file_version(path):
    """The file version in an exe's VS_FIXEDFILEINFO, as major.minor.build.revision."""
    data = open(path, "rb").read()
    at = data.find(b"\xbd\x04\xef\xfe")
    if at < 0:
        return ""
    high, low = struct.unpack_from("<II", data, at + 8)
    return f"{high >> 16}.{high & 0xffff}.{low >> 16}.{low & 0xffff}"


def write_list(folder):
    rows = []
    for name in sorted(os.listdir(folder)):
        path = os.path.join(folder, name)
        if name == "UpdateList.xml" or not os.path.isfile(path):
            continue
        version = file_version(path) if name.lower().endswith(".exe") else ""
        date = datetime.datetime.fromtimestamp(os.path.getmtime(path)).strftime("%Y-%m-%d %H:%M:%S")
        rows.append(f"  <file>\n    <filename>{escape(name)}</filename>\n    <target>{escape(name)}</target>\n"
                    f"    <version>{version}</version>\n    <filelength>{os.path.getsize(path)}</filelength>\n"
                    f"    <lastmodifydate>{date}</lastmodifydate>\n  </file>\n")
    with open(os.path.join(folder, "UpdateList.xml"), "w", encoding="utf-8") as f:
        f.write('<?xml version="1.0" encoding="utf-8"?>\n<updatelist>\n' + "".join(rows) + "</updatelist>\n")


if __name__ == "__main__":
    folder = sys.argv[1]
    port = int(sys.argv[2]) if len(sys.argv) > 2 else 8000
    write_list(folder)
    handler = functools.partial(http.server.SimpleHTTPRequestHandler, directory=folder)
    server = http.server.ThreadingHTTPServer(("127.0.0.1", port), handler)
    print(f"serving {folder} at http://127.0.0.1:{port}/", flush=True)
    server.serve_forever()
