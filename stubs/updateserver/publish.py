#!/usr/bin/env python3
"""Stand-in for the vendor's update server (AutoUpgrade): publishes a folder of new program
files as an update site in the layout the updater reads, to be served by python3's http.server.

    publish.py SRC SITE URL [--opt OPTSRC] [--version V] [--history TEXT]
    python3 -m http.server PORT --bind 127.0.0.1 --directory SITE

SITE gets update.ini (the configuration Settings.ini's [Upgrade] URL points at: [Update] and, with
--opt, [OptUpdate], each with Version, LastDate, PkgUrl and HisUrl), a file list for the required
files (filelist.ini) and one for the optional ones (optfilelist.ini) with one section a file (Hash,
ZipHash, Path, PkgUrl), one zip a file under pkg/, and history.txt. URL is where SITE is served.
Hashes are Base64 of MD5, as the updater computes them.
"""
import argparse, base64, hashlib, os, time, zipfile


def md5(path):
    with open(path, "rb") as f:
        return base64.b64encode(hashlib.md5(f.read()).digest()).decode()


def publish_list(src, site, url, name):
    """Zips each file of src into site/pkg and writes the file list site/name."""
    os.makedirs(os.path.join(site, "pkg"), exist_ok=True)
    lines = []
    for root, _, files in sorted(os.walk(src)):
        for f in sorted(files):
            path = os.path.join(root, f)
            rel = os.path.relpath(path, src).replace(os.sep, "\\")
            zipname = rel.replace("\\", "_") + ".zip"
            zippath = os.path.join(site, "pkg", zipname)
            with zipfile.ZipFile(zippath, "w", zipfile.ZIP_DEFLATED) as z:
                z.write(path, f)
            lines += ["[%s]" % rel, "Hash=" + md5(path), "ZipHash=" + md5(zippath),
                      "Path=" + rel.rpartition("\\")[0], "PkgUrl=%spkg/%s" % (url, zipname), ""]
    with open(os.path.join(site, name), "w", newline="\r\n") as out:
        out.write("\n".join(lines))


def main():
    p = argparse.ArgumentParser(description="Publish a folder as an update site for AutoUpgrade.exe.")
    p.add_argument("src", help="folder with the new program files (required update)")
    p.add_argument("site", help="folder to write the site into")
    p.add_argument("url", help="URL the site is served at, e.g. http://127.0.0.1:8000/")
    p.add_argument("--opt", help="folder with the optional files")
    p.add_argument("--version", default="1.0.0.0", help="version of the new main program")
    p.add_argument("--history", default="", help="release notes text")
    a = p.parse_args()
    url = a.url if a.url.endswith("/") else a.url + "/"
    os.makedirs(a.site, exist_ok=True)
    date = time.strftime("%Y%m%d%H%M%S")
    ini = []
    for section, src, name in (("Update", a.src, "filelist.ini"), ("OptUpdate", a.opt, "optfilelist.ini")):
        if src:
            publish_list(src, a.site, url, name)
            ini += ["[%s]" % section, "Version=" + a.version, "LastDate=" + date,
                    "PkgUrl=" + url + name, "HisUrl=" + url + "history.txt", ""]
    with open(os.path.join(a.site, "update.ini"), "w", newline="\r\n") as out:
        out.write("\n".join(ini))
    with open(os.path.join(a.site, "history.txt"), "w", encoding="utf-8") as out:
        out.write(a.history)


if __name__ == "__main__":
    main()
