#!/usr/bin/env python3
"""Writes VALRANO's combined-wall tables (SingleHpileCombinedSheetData.txt, DoubleHpileCombinedSheetData.txt,
CombinedSheetPipePileData.txt; tab separated, a header line, unit system 1: in, in2, in3, in4, lb/ft, values per
foot of wall) from the king piles of TXTdata/DATABASE_v3MOD.txt (or a pipe of diameter D and wall t) and the US
sheet piles of TXTdata/SHEETPILESDATA.TXT. One system = nK king piles (1 single, 2 double H side by side) and a pair
of sheets of width b: system width SW = nK bf + 2 b (pipe: D + 2 b), as the section drawing lays them out.
H piles: sheets flush with the soil-side face of the king pile (y = 0 there, as the drawing puts them), centroid at
h/2; combined neutral axis ybar and I by the parallel-axis rule, per foot = total / (SW/12).
v = ybar, v1 = D - ybar (NA to the soil face and to the waler flange): Sxx1 = I/v, Sxx2 = I/v1; v2 NA to the sheet
interlock (Z: outer flange y = h, U: centre line y = h/2), v3 NA to the outer sheet flange (y = h); vB..vB3 the same
points from the king pile's own centroid (vB = vB1 = D/2); u, u1 king pile's and sheets' centroid to the NA; SxxB2
the king piles' modulus at the flange the sheets join, per foot. Pipes: sheets centred on the pipe axis (the reader's v = D/2), Sxx = I/(D/2).
Usage: python3 tools/combined_walls.py 002_VALRANO/src/TXTdata"""
import math, os, sys

D_ = sys.argv[1]
rd = lambda p: [l.rstrip('\r\n').split('~') for l in open(os.path.join(D_, p)) if not l.startswith("'")]
BEAM = {r[0]: dict(zip('DES Type D bf tf tw tP T k A W Ixx Iyy Sxx Syy Zxx Zyy J Cw rX rY rT'.split(), r)) for r in rd('DATABASE_v3MOD.txt')}
SHEET = {r[0]: r for r in rd('SHEETPILESDATA.TXT')[1:] if r[6] == '1'}
f = lambda x: ('%.4f' % x).rstrip('0').rstrip('.')
SCOLS = 'SheetDES Manufacturer Country Shape Interlock HotRolled Asheet b Wsheet h Tf Tw IxxSheet SxxSheet Alpha'.split()


def sheet(n):  # the 15 sheet columns (UNITS column left out) and its numbers
    r = SHEET[n]
    return r[:6] + r[7:], {k: float(r[i]) for k, i in (('A', 7), ('b', 8), ('W', 9), ('h', 10), ('I', 13))}, r[3]


def hpile(bn, sn, nK):
    b, (scol, s, shape) = {k: (float(v) if k != 'DES' else v) for k, v in BEAM[bn].items()}, sheet(sn)
    D, h, ft = b['D'], s['h'], (nK * b['bf'] + 2 * s['b']) / 12.0
    Ab, Ib, As, Is = nK * b['A'], nK * b['Ixx'], s['A'] * 2 * s['b'] / 12, s['I'] * 2 * s['b'] / 12
    yb = (Ab * D / 2 + As * h / 2) / (Ab + As)
    I = Ib + Ab * (D / 2 - yb) ** 2 + Is + As * (h / 2 - yb) ** 2
    yi = h if shape == 'Z' else h / 2
    v, v1, v2, v3 = yb, D - yb, abs(yi - yb), abs(h - yb)
    vB, vB2, vB3 = D / 2, abs(yi - D / 2), abs(h - D / 2)
    Wt = (nK * b['W'] + s['W'] * 2 * s['b'] / 12) / ft
    kshare = 100 * (Ib + Ab * (D / 2 - yb) ** 2) / I
    vs = [v, v1, v2] + ([v3] if nK == 2 else [])
    beam = [nK * b['A'], b['W'], D, b['bf'], b['tf'], b['tw'], b['k'] - b['tf'], nK * b['Ixx'], nK * b['Iyy'],
            nK * b['Sxx'], nK * b['Syy'], Ib / vB / ft, b['rX'], b['rY']]
    des = ('2x' if nK == 2 else '') + bn + '/' + sn
    return [des, bn, sn, '2', str(nK)] + [f(x) for x in [12 * ft] + vs + [(Ab + As) / ft, I / ft, I / ft / v, I / ft / v1,
            Wt, kshare, 100 - kshare, vB, vB] + [vB2] + ([vB3] if nK == 2 else []) + [abs(D / 2 - yb), abs(h / 2 - yb)] + beam] + scol


def pipe(D, t, sn):
    scol, s, shape = sheet(sn)
    ft = (D + 2 * s['b']) / 12.0
    Ap, Ip, As, Is = math.pi / 4 * (D ** 2 - (D - 2 * t) ** 2), math.pi / 64 * (D ** 4 - (D - 2 * t) ** 4), s['A'] * 2 * s['b'] / 12, s['I'] * 2 * s['b'] / 12
    Wt = (Ap / 144 * 490 + s['W'] * 2 * s['b'] / 12) / ft
    return ['PP%sX%s/%s' % (f(D), f(t), sn), f(D), f(t)] + [f(x) for x in (Wt, 12 * ft, (Ip + Is) / ft, (Ip + Is) / ft / (D / 2), (Ap + As) / ft)] + scol


HS = 'DES Beam Sheet Sheets KingPiles SystemWidth v v1 v2 A Ixx Sxx1 Sxx2 Weight KingPileI% SheetI% vB vB1 vB2 u u1 ' \
     'Abeam Wbeam D bf tf tw k-tf IxxBeam IyyBeam SxxBeam SyyBeam SxxB2 rX rY'.split() + SCOLS
HD = HS[:9] + ['v3'] + HS[9:19] + ['vB3'] + HS[19:]
HP = 'DES D t Weight SystemWidth Ixx Sxx A'.split() + SCOLS
T = {'SingleHpileCombinedSheetData.txt': [HS] + [hpile(b, s, 1) for b, s in
                                               (('W14X48', 'PZ 22'), ('W18X50', 'PZ 22'), ('W18X50', 'PZ 27'), ('HP14X73', 'PZ 27'))],
     'DoubleHpileCombinedSheetData.txt': [HD] + [hpile(b, s, 2) for b, s in (('W18X50', 'PZ 22'), ('HP14X73', 'PZ 27'))],
     'CombinedSheetPipePileData.txt': [HP] + [pipe(D, t, s) for D, t, s in ((24, 0.5, 'PZ 22'), (24, 0.5, 'PZ 27'), (12.75, 0.349, 'PZ 22'))]}
for n, rows in T.items():
    assert all(len(r) == len(rows[0]) for r in rows), n
    open(os.path.join(D_, n), 'w', newline='').write(''.join('\t'.join(r) + '\r\n' for r in rows))
