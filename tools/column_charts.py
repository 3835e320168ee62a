#!/usr/bin/env python3
"""Draws the column design charts of VALRANO's RC solver into 002_VALRANO/src/Diagrams (kept out of the build).
Each omega curve is computed from the section's mechanics with the laws of the program's section capacity code
(ConcreteDetailedSection.GenerateEnvelope, codes with partial factors): a block of fcd over 0.8 x, eps_cu 0.0035
at the most compressed fibre, bars elastic-plastic with Es = 29000 ksi and fyd = fy / 1.15, bars inside the block
displacing concrete (charged at fcd = 0.85 * 30 / 1.5 = 17 MPa). Normalised as the RC solver reads the charts:
rectangle nu = N / (b h fcd), mu1 = My / (b^2 h fcd), mu2 = Mz / (b h^2 fcd), omega = As fyd / (b h fcd), one panel
per nu (compression negative); circle nu = N / (pi r^2 fcd), mu = M / (2 pi r^3 fcd), omega = As fyd / (pi r^2 fcd).
Usage: python3 tools/column_charts.py 002_VALRANO/src/Diagrams"""
import math, os, struct, sys

ECU, BETA, ES, FCD, STEP, WMAX = 0.0035, 0.8, 29000 * 6.894757, 0.85 * 30 / 1.5, 0.1, 1.45
PAL = [(255, 255, 255), (200, 200, 200), (140, 140, 140), (0, 0, 0), (230, 0, 0), (0, 170, 0), (0, 0, 230),
       (230, 0, 230), (0, 170, 230), (230, 120, 0), (110, 50, 0)]
FONT = {'0': '111101101101111', '1': '010110010010111', '2': '111001111100111', '3': '111001111001111',
        '4': '101101111001001', '5': '111100111001111', '6': '111100111101111', '7': '111001010010010',
        '8': '111101111101111', '9': '111101111001111', '.': '000000000000010', '-': '000000111000000',
        '=': '000111000111000', 'v': '000000101101010', 'w': '000000101111111', 'm': '000000111111101',
        'd': '001001111101111', 'h': '100100111101101', 'r': '000000111100100', '/': '001001010100100', 'S': '111100111001111'}


def clip(poly, nx, ny, s0):  # the part of the polygon where nx x + ny y >= s0
    out = []
    for i in range(len(poly)):
        p, q = poly[i - 1], poly[i]
        sp, sq = nx * p[0] + ny * p[1] - s0, nx * q[0] + ny * q[1] - s0
        if (sp >= 0) != (sq >= 0):
            t = sp / (sp - sq)
            out.append((p[0] + t * (q[0] - p[0]), p[1] + t * (q[1] - p[1])))
        if sq >= 0:
            out.append(q)
    return out


def forces(sec, w, fyd, nx, ny, x):  # normalised N (compression +), Mx = sum F x, My = sum F y
    poly, area, bars = sec
    smax = max(nx * p[0] + ny * p[1] for p in poly)
    sna, sblk = smax - x, smax - BETA * x
    c = clip(poly, nx, ny, sblk)
    N = Mx = My = 0.0
    for i in range(len(c)):
        (x0, y0), (x1, y1) = c[i - 1], c[i]
        k = x0 * y1 - x1 * y0
        N += k / 2; Mx += (x0 + x1) * k / 6; My += (y0 + y1) * k / 6
    N, Mx, My = N / area, Mx / area, My / area
    for bx, by, f in bars:
        s = nx * bx + ny * by
        sig = max(-fyd, min(fyd, ES * ECU * (s - sna) / x)) - (FCD if s >= sblk else 0)
        F = w * f * sig / fyd
        N += F; Mx += F * bx; My += F * by
    return N, Mx, My


def solve(sec, w, fyd, nx, ny, n):  # neutral axis depth x giving N = n (N grows with x)
    lo, hi = math.log(1e-5), math.log(1e4)
    if not forces(sec, w, fyd, nx, ny, 1e-5)[0] <= n <= forces(sec, w, fyd, nx, ny, 1e4)[0]:
        return None
    for _ in range(60):
        mid = (lo + hi) / 2
        if forces(sec, w, fyd, nx, ny, math.exp(mid))[0] < n: lo = mid
        else: hi = mid
    return forces(sec, w, fyd, nx, ny, math.exp(hi))


def rect(d, cont):
    a = 0.5 - d
    if cont:  # 32 bars evenly round the perimeter: As / 4 on each side
        pts = [(-a + 2 * a * k / 8, -a) for k in range(8)]
        pts = pts + [(-y, x) for x, y in pts] + [(-x, -y) for x, y in pts] + [(y, -x) for x, y in pts]
    else:
        pts = [(a, a), (-a, a), (-a, -a), (a, -a)]
    return [(-.5, -.5), (.5, -.5), (.5, .5), (-.5, .5)], 1.0, [(x, y, 1 / len(pts)) for x, y in pts]


def circle(d):  # radius 1, 36 bars on radius 1 - d
    poly = [(math.cos(2 * math.pi * k / 360), math.sin(2 * math.pi * k / 360)) for k in range(360)]
    area = abs(sum(p[0] * q[1] - q[0] * p[1] for p, q in zip(poly, poly[1:] + poly[:1]))) / 2
    return poly, area, [((1 - d) * math.cos(2 * math.pi * k / 36), (1 - d) * math.sin(2 * math.pi * k / 36), 1 / 36) for k in range(36)]


class Img:
    def __init__(self, w, h):
        self.w, self.h, self.px = w, h, [bytearray(w) for _ in range(h)]

    def dot(self, x, y, c, r=0.0, text=False):
        for iy in range(int(math.floor(y - r)), int(math.ceil(y + r)) + 1):
            for ix in range(int(math.floor(x - r)), int(math.ceil(x + r)) + 1):
                if 0 <= ix < self.w and 0 <= iy < self.h and (ix - x) ** 2 + (iy - y) ** 2 <= r * r + 0.25:
                    if not text or self.px[iy][ix] < 2: self.px[iy][ix] = c

    def line(self, pts, c, r=1.3):
        for (x0, y0), (x1, y1) in zip(pts, pts[1:]):
            n = int(max(abs(x1 - x0), abs(y1 - y0)) * 3) + 1
            for k in range(n + 1):
                self.dot(x0 + (x1 - x0) * k / n, y0 + (y1 - y0) * k / n, c, r)

    def text(self, x, y, s, c=2):  # never paints over a curve
        for ch in s:
            for k, b in enumerate(FONT.get(ch, '0' * 15)):
                if b == '1':
                    for dy in range(2):
                        for dx in range(2): self.dot(x + 2 * (k % 3) + dx, y + 2 * (k // 3) + dy, c, 0, True)
            x += 8

    def save(self, fn):  # 4-bit palette BMP
        rb = ((self.w + 1) // 2 + 3) // 4 * 4
        data = bytearray()
        for row in reversed(self.px):
            r = bytearray(rb)
            for i, v in enumerate(row): r[i // 2] |= v << (4 if i % 2 == 0 else 0)
            data += r
        off = 14 + 40 + 64
        pal = b''.join(bytes((b, g, r, 0)) for r, g, b in PAL + [(255, 255, 255)] * (16 - len(PAL)))
        with open(fn, 'wb') as f:
            f.write(b'BM' + struct.pack('<IHHI', off + len(data), 0, 0, off))
            f.write(struct.pack('<IiiHHIIiiII', 40, self.w, self.h, 1, 4, 0, len(data), 2835, 2835, 16, 0) + pal + data)


def omegas(nu_c):  # curve values: from 0 where the concrete alone carries nu, else one step above the least omega
    if 0 < nu_c < 1 - 1e-9: return 0.0, [k * STEP for k in range(int(WMAX / STEP) + 1)]
    w0 = max(0.0, (nu_c - 1) / (1 - FCD / (500 / 1.15)))
    return w0 + STEP, [w0 + k * STEP for k in range(1, int((WMAX - w0) / STEP) + 1)]


def sector_xml(v, x0, y0, sx, sy, first, col, step=STEP):
    argb = (0xFF << 24 | PAL[col][0] << 16 | PAL[col][1] << 8 | PAL[col][2]) - (1 << 32)
    return ('  <Sector><Value>%g</Value><X0>%d</X0><Y0>%d</Y0><Angle>0</Angle><PixelsPerUnitX>%.4f</PixelsPerUnitX>'
            '<PixelsPerUnitY>%.4f</PixelsPerUnitY><CurveFirst>%.4f</CurveFirst><CurveStep>%g</CurveStep>'
            '<CurveColor>%d</CurveColor></Sector>\n' % (v, x0, y0, sx, sy, first, step, argb))


def write_xml(fn, title, sectors):
    with open(fn, 'w') as f:
        f.write('<?xml version="1.0" encoding="utf-8"?>\n<!-- %s. Made by tools/column_charts.py. -->\n<GraphSettings>\n%s</GraphSettings>\n'
                % (title, ''.join(sectors)))


def rect_chart(folder, bmp, xml, d, cont):
    P, M, sec, fyd = 300, 24, rect(d, cont), 500 / 1.15
    img, sectors = Img(4 * P, 2 * P), []
    for i in range(8):
        v = round(-0.2 * i, 1) + 0.0
        first, ws = omegas(-v)
        curves = []
        for w in ws:
            pts = [solve(sec, w, fyd, math.cos(a), math.sin(a), -v) for a in [math.radians(-8 + 1.5 * k) for k in range(72)]]
            curves.append((w, [(p[1], p[2]) for p in pts if p]))
        scale = (P - M - 12) / max(max(max(x, y) for x, y in c) for w, c in curves if c)
        x0, y0 = (i % 4) * P + M, (i // 4 + 1) * P - M
        img.line([(x0, y0 - P + M + 4), (x0, y0), (x0 + P - M - 4, y0)], 1, 0.5)
        img.line([(x0 - M + 2, y0 - P + M - 1), (x0 + P - M, y0 - P + M - 1), (x0 + P - M, y0 + M - 1)], 1, 0.5)
        for k in range(1, 20):
            if k / 10 * scale < P - M - 4:
                img.line([(x0 + k / 10 * scale, y0), (x0 + k / 10 * scale, y0 + 3)], 1, 0.5)
                img.line([(x0, y0 - k / 10 * scale), (x0 - 3, y0 - k / 10 * scale)], 1, 0.5)
                if k % 2 == 0: img.text(x0 + k / 10 * scale - 10, y0 + 7, '%.1f' % (k / 10))
        for w, c in curves:
            img.line([(x0 + x * scale, y0 - y * scale) for x, y in c], 3 + i)
            top = max(c, key=lambda p: p[1])
            img.text(x0 + top[0] * scale + 4, y0 - top[1] * scale - 12, '%.2f' % w)
        img.text(x0 + P - M - 150, y0 - P + M + 6, 'v=%.1f' % v)
        img.text(x0 + P - M - 150, y0 - P + M + 20, 'd/h=%.2f' % d)
        sectors.append(sector_xml(v, x0, y0, scale, scale, first, 3 + i))
    img.save(os.path.join(folder, bmp))
    write_xml(os.path.join(folder, xml), 'Rectangular column, %s, d1/h = %.2f, S500: omega for (mu1, mu2) in one sector per nu'
              % ('bars evenly round the sides' if cont else 'bars at the four corners', d), sectors)


def circ_chart(folder, bmp, xml, fy, d=0.15):
    W, H, M, sec, fyd = 420, 820, 24, circle(d), fy / 1.15
    nt, nb = WMAX, -(1 + WMAX * (1 - FCD / fyd))
    curves = []
    for w in [k * STEP / 2 for k in range(1, int(2 * WMAX / STEP) + 1)]:
        c = [forces(sec, w, fyd, 0, 1, math.exp(math.log(1e-5) + (math.log(1e4) - math.log(1e-5)) * k / 299)) for k in range(300)]
        c = [(p[2] / 2, -p[0]) for p in c]
        curves.append((w, [(-x, y) for x, y in reversed(c)][-15:] + c + [(-x, y) for x, y in reversed(c)][:15]))
    sx = (W - M - 20) / max(max(x for x, y in c) for w, c in curves)
    sy = (H - 30) / (nt - nb)
    x0, y0 = M, 15 + nt * sy
    img = Img(W, H)
    img.line([(x0, 5), (x0, H - 5)], 1, 0.5)
    img.line([(x0, y0), (W - 5, y0)], 1, 0.5)
    for k in range(-20, 15):
        img.line([(x0 - 3, y0 - k / 10 * sy), (x0, y0 - k / 10 * sy)], 1, 0.5)
        if k % 5 == 0 and k <= 0: img.text(x0 + 4, y0 - k / 10 * sy - 12, '%.1f' % (k / 10))
    for k in range(1, 10):
        img.line([(x0 + k / 10 * sx, y0), (x0 + k / 10 * sx, y0 + 3)], 1, 0.5)
    for w, c in curves:
        img.line([(x0 + x * sx, y0 - y * sy) for x, y in c], 3)
        if round(w / STEP, 3) % 1 == 0: img.text(x0 + 6, y0 - w * sy - 12, '%.1f' % w)
    img.text(W - 150, 10, 'S%d d/r=%.2f' % (fy, d))
    img.save(os.path.join(folder, bmp))
    write_xml(os.path.join(folder, xml), 'Circular column, S%d, 36 bars on a circle, d1/r = %.2f: omega for (mu, nu)' % (fy, d),
              [sector_xml(0, x0, y0, sx, sy, STEP / 2, 3, STEP / 2)])


if __name__ == '__main__':
    root = sys.argv[1]
    for sub in ('Reinforcement_at_4_edges', 'Continuous_Reinforcement', 'Circular'):
        os.makedirs(os.path.join(root, sub), exist_ok=True)
    for d, n in ((0.05, '05'), (0.10, '10'), (0.15, '15')):
        rect_chart(os.path.join(root, 'Reinforcement_at_4_edges'), 'Point_Reinf_d_h_0%s.BMP' % n, 'GraphSettings_%s.XML' % n, d, False)
        rect_chart(os.path.join(root, 'Continuous_Reinforcement'), 'Cont_Reinf_d_h_0%s.BMP' % n, 'GraphSettings_%s.XML' % n, d, True)
    for fy in (400, 500):
        circ_chart(os.path.join(root, 'Circular'), 'Col_S%d.BMP' % fy, 'Circular_S%d.XML' % fy, fy)
