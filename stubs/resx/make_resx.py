# Produces BLANK placeholder resources (.resx) for the MailMgr forms: there is no art, so every image is empty.
"""Writes 006_Telsano/src/MailMgr/{FormMain,FormMailEdit,FormAddressBook,FormSplash}.resx.

Run: python3 stubs/resx/make_resx.py   (from the repository root; standard library only)

ImageStream entries are BinaryFormatter-serialized System.Windows.Forms.ImageListStreamer
objects whose "Data" member is "MSFt" + RLE((count, byte) pairs) of the Windows
ImageList_Write stream: a 28-byte ILHEAD, the image BMP (32bpp, 4 images per row) and the
1bpp mask BMP (all set = transparent). Mono's ImageListStreamer reads the image BMP length as
bfSize + biSizeImage, so bfSize holds the header size (as comctl32 writes it).
Icons are 16x16 32bpp fully transparent .ico files; the splash bitmap is a plain white PNG.
"""
import base64, os, struct, zlib

ROOT = os.path.dirname(os.path.dirname(os.path.dirname(os.path.abspath(__file__))))
OUT = os.path.join(ROOT, "006_Telsano", "src", "MailMgr")

SWF = "System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"

# form -> list of (resource name, kind, argument)
FORMS = {
    "FormMain": [("imageToolBar.ImageStream", "ils", 7),          # toolbar ImageIndex 0..6
                 ("imageListViewMessage.ImageStream", "ils", 1),  # attachment mark, ImageIndex 0
                 ("imageTreeView.ImageStream", "ils", 8),         # nodes 0..5, default 6, selected 7
                 ("$this.Icon", "ico", 16)],
    "FormMailEdit": [("imageListToolBar.ImageStream", "ils", 5), ("$this.Icon", "ico", 16)],
    "FormAddressBook": [("imageListToolBar.ImageStream", "ils", 4), ("$this.Icon", "ico", 16)],
    "FormSplash": [("$this.BackgroundImage", "png", (400, 300))],
}


def bmp(width, height, bpp, pixels, palette=b""):
    """BMP file, bottom-up BI_RGB. bfSize = header size, biSizeImage = pixel bytes (comctl32 style)."""
    off = 14 + 40 + len(palette)
    info = struct.pack("<IiiHHIIiiII", 40, width, height, 1, bpp, 0, len(pixels), 0, 0,
                       len(palette) // 4, 0)
    return struct.pack("<2sIHHI", b"BM", off, 0, 0, off) + info + palette + pixels


def imagelist_data(count, cx=16, cy=16, cols=4):
    rows = max(1, (count + cols - 1) // cols)
    w, h = cx * cols, cy * rows
    image = bmp(w, h, 32, bytes(w * h * 4))                    # all zero: transparent black
    stride = ((w + 31) // 32) * 4
    mask = bmp(w, h, 1, b"\xff" * (stride * h), b"\0\0\0\0\xff\xff\xff\0")  # 1 = transparent
    # ILHEAD: magic 'IL', version 0x101, cCurImage, cMaxImage, cGrow, cx, cy, bkcolor CLR_NONE,
    # flags ILC_MASK|ILC_COLOR32, ovls[4] = -1
    head = struct.pack("<2sHHHHHHIH4h", b"IL", 0x101, count, rows * cols, cols, cx, cy,
                       0xFFFFFFFF, 0x21, -1, -1, -1, -1)
    raw = head + image + mask
    rle = bytearray(b"MSFt")
    i = 0
    while i < len(raw):
        n = 1
        while i + n < len(raw) and n < 255 and raw[i + n] == raw[i]:
            n += 1
        rle += bytes((n, raw[i]))
        i += n
    return bytes(rle)


def lps(s):
    """BinaryFormatter length-prefixed string (7-bit encoded length)."""
    b = s.encode("utf-8")
    n, out = len(b), bytearray()
    while True:
        if n < 0x80:
            out.append(n)
            break
        out.append((n & 0x7F) | 0x80)
        n >>= 7
    return bytes(out) + b


def imagelist_streamer(count):
    data = imagelist_data(count)
    return (b"\x00" + struct.pack("<iiii", 1, -1, 1, 0)                       # header, root id 1
            + b"\x0c" + struct.pack("<i", 2) + lps(SWF)                       # BinaryLibrary 2
            + b"\x05" + struct.pack("<i", 1) + lps("System.Windows.Forms.ImageListStreamer")
            + struct.pack("<i", 1) + lps("Data") + b"\x07\x02" + struct.pack("<i", 2)
            + b"\x09" + struct.pack("<i", 3)                                  # Data -> object 3
            + b"\x0f" + struct.pack("<ii", 3, len(data)) + b"\x02" + data     # byte[] object 3
            + b"\x0b")                                                        # MessageEnd


def icon(size):
    pixels = bytes(size * size * 4)                              # 32bpp, alpha 0
    andmask = b"\xff" * (((size + 31) // 32) * 4 * size)          # all transparent
    dib = struct.pack("<IiiHHIIiiII", 40, size, size * 2, 1, 32, 0, 0, 0, 0, 0, 0) + pixels + andmask
    return (struct.pack("<HHH", 0, 1, 1)
            + struct.pack("<BBBBHHII", size % 256, size % 256, 0, 0, 1, 32, len(dib), 22) + dib)


def png(width, height, rgb=(255, 255, 255)):
    def chunk(t, d):
        return struct.pack(">I", len(d)) + t + d + struct.pack(">I", zlib.crc32(t + d) & 0xFFFFFFFF)
    row = b"\0" + bytes(rgb) * width
    return (b"\x89PNG\r\n\x1a\n"
            + chunk(b"IHDR", struct.pack(">IIBBBBB", width, height, 8, 2, 0, 0, 0))
            + chunk(b"IDAT", zlib.compress(row * height, 9)) + chunk(b"IEND", b""))


def b64(data, indent="        "):
    s = base64.b64encode(data).decode("ascii")
    return "\n".join(indent + s[i:i + 80] for i in range(0, len(s), 80))


HEADER = """<?xml version="1.0" encoding="utf-8"?>
<!-- Blank placeholder resources generated by stubs/resx/make_resx.py (no original art). -->
<root>
  <resheader name="resmimetype">
    <value>text/microsoft-resx</value>
  </resheader>
  <resheader name="version">
    <value>2.0</value>
  </resheader>
  <resheader name="reader">
    <value>System.Resources.ResXResourceReader, %(swf)s</value>
  </resheader>
  <resheader name="writer">
    <value>System.Resources.ResXResourceWriter, %(swf)s</value>
  </resheader>
""" % {"swf": SWF}


def main():
    for form, entries in FORMS.items():
        parts = [HEADER]
        for name, kind, arg in entries:
            if kind == "ils":
                parts.append('  <data name="%s" mimetype="application/x-microsoft.net.object.binary.base64">\n'
                             "    <value>\n%s\n    </value>\n  </data>\n" % (name, b64(imagelist_streamer(arg))))
            else:
                typ = "System.Drawing.Icon" if kind == "ico" else "System.Drawing.Bitmap"
                data = icon(arg) if kind == "ico" else png(*arg)
                parts.append('  <data name="%s" type="%s, System.Drawing" '
                             'mimetype="application/x-microsoft.net.object.bytearray.base64">\n'
                             "    <value>\n%s\n    </value>\n  </data>\n" % (name, typ, b64(data)))
        parts.append("</root>\n")
        path = os.path.join(OUT, form + ".resx")
        with open(path, "w", newline="\n") as f:
            f.write("".join(parts))
        print("wrote", os.path.relpath(path, ROOT))


if __name__ == "__main__":
    main()
