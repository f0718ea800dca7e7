# Stand-in for thermopack.cubic (see __init__.py): Peng-Robinson (1978 alpha) and Soave-Redlich-Kwong with the
# classic van der Waals mixing rule (kij = 0). Ideal-gas reference: 298.15 K and 101325 Pa (enthalpy and entropy
# 0 there). Compound data (Tc, Pc, acentric factor, ideal-gas Cp = A + B T + C T^2 + D T^3 in J/(mol K)) from
# standard tables (Poling, Prausnitz, O'Connell; Reid, Prausnitz, Poling).
import math

R = 8.31446261815324
T0, P0 = 298.15, 101325.0

COMPS = {
    # id: (Tc K, Pc Pa, omega, CpA, CpB, CpC, CpD)
    "H2O": (647.1, 22.064e6, 0.345, 32.24, 1.924e-3, 1.055e-5, -3.596e-9),
    "C1": (190.56, 4.599e6, 0.011, 19.25, 5.213e-2, 1.197e-5, -1.132e-8),
    "C2": (305.32, 4.872e6, 0.099, 5.409, 1.781e-1, -6.938e-5, 8.713e-9),
    "C3": (369.83, 4.248e6, 0.152, -4.224, 3.063e-1, -1.586e-4, 3.215e-8),
    "NC4": (425.12, 3.796e6, 0.200, 9.487, 3.313e-1, -1.108e-4, -2.822e-9),
    "IC4": (407.8, 3.640e6, 0.184, -1.390, 3.847e-1, -1.846e-4, 2.895e-8),
    "NC5": (469.7, 3.370e6, 0.252, -3.626, 4.873e-1, -2.580e-4, 5.305e-8),
    "NC6": (507.6, 3.025e6, 0.301, -4.413, 5.820e-1, -3.119e-4, 6.494e-8),
    "NC7": (540.2, 2.740e6, 0.350, -5.146, 6.762e-1, -3.651e-4, 7.658e-8),
    "BENZENE": (562.05, 4.895e6, 0.210, -33.92, 4.739e-1, -3.017e-4, 7.130e-8),
    "TOLU": (591.75, 4.108e6, 0.264, -24.35, 5.125e-1, -2.765e-4, 4.911e-8),
    "MEOH": (512.64, 8.097e6, 0.565, 21.15, 7.092e-2, 2.587e-5, -2.852e-8),
    "ETOH": (513.92, 6.148e6, 0.649, 9.014, 2.141e-1, -8.390e-5, 1.373e-9),
    "N2": (126.2, 3.398e6, 0.037, 31.15, -1.357e-2, 2.680e-5, -1.168e-8),
    "O2": (154.58, 5.043e6, 0.022, 28.11, -3.680e-6, 1.746e-5, -1.065e-8),
    "H2": (33.19, 1.313e6, -0.216, 27.14, 9.274e-3, -1.381e-5, 7.645e-9),
    "CO2": (304.12, 7.374e6, 0.225, 19.80, 7.344e-2, -5.602e-5, 1.715e-8),
    "CO": (132.85, 3.494e6, 0.045, 30.87, -1.285e-2, 2.789e-5, -1.272e-8),
    "H2S": (373.4, 8.963e6, 0.090, 31.94, 1.436e-3, 2.432e-5, -1.176e-8),
    "NH3": (405.4, 11.353e6, 0.257, 27.31, 2.383e-2, 1.707e-5, -1.185e-8),
}


class FlashResult:
    """Result of two_phase_tpflash: x, y, betaV and betaL."""

    def __init__(self, x, y, betaV):
        self.x, self.y, self.betaV, self.betaL = x, y, betaV, 1.0 - betaV


class cubic:
    """A cubic equation of state for the comma-separated compound ids given."""
    LIQPH, VAPPH, MINGIBBSPH = 1, 2, 3

    def __init__(self, comps, d1, d2, omega_a, omega_b, mfun):
        self.comps = [c.strip() for c in comps.split(",")]
        unknown = [c for c in self.comps if c not in COMPS]
        if unknown:
            raise ValueError("thermopack stand-in: unknown component(s) " + ", ".join(unknown))
        self.d1, self.d2 = d1, d2
        self.nc = len(self.comps)
        data = [COMPS[c] for c in self.comps]
        self.tc = [d[0] for d in data]
        self.pc = [d[1] for d in data]
        self.w = [d[2] for d in data]
        self.cp = [d[3:] for d in data]
        self.ac = [omega_a * (R * d[0]) ** 2 / d[1] for d in data]
        self.bi = [omega_b * R * d[0] / d[1] for d in data]
        self.m = [mfun(d[2]) for d in data]

    # ------------------------------------------------------------------ equation of state

    def _a(self, T):
        """a_i(T) and da_i/dT."""
        a, da = [], []
        for i in range(self.nc):
            sq = math.sqrt(T / self.tc[i])
            f = 1 + self.m[i] * (1 - sq)
            a.append(self.ac[i] * f * f)
            da.append(-self.ac[i] * f * self.m[i] * sq / T)
        return a, da

    def _mix(self, T, x):
        a, da = self._a(T)
        s = [sum(x[j] * math.sqrt(a[i] * a[j]) for j in range(self.nc)) for i in range(self.nc)]
        am = sum(x[i] * s[i] for i in range(self.nc))
        dam = sum(x[i] * x[j] * (da[i] * a[j] + a[i] * da[j]) / (2 * math.sqrt(a[i] * a[j]))
                  for i in range(self.nc) for j in range(self.nc))
        bm = sum(x[i] * self.bi[i] for i in range(self.nc))
        return am, dam, bm, s

    def _roots(self, A, B):
        d1, d2 = self.d1, self.d2
        c2 = -(1 + B - (d1 + d2) * B)
        c1 = A + d1 * d2 * B * B - (d1 + d2) * B * (1 + B)
        c0 = -(A * B + d1 * d2 * B * B * (1 + B))
        p = c1 - c2 * c2 / 3
        q = 2 * c2 ** 3 / 27 - c2 * c1 / 3 + c0
        disc = q * q / 4 + p ** 3 / 27
        if disc > 0:
            u = -q / 2 + math.sqrt(disc)
            v = -q / 2 - math.sqrt(disc)
            roots = [math.copysign(abs(u) ** (1 / 3), u) + math.copysign(abs(v) ** (1 / 3), v) - c2 / 3]
        else:
            r = 2 * math.sqrt(-p / 3)
            phi = math.acos(max(-1.0, min(1.0, 3 * q / (p * r))))
            roots = [r * math.cos((phi - 2 * math.pi * k) / 3) - c2 / 3 for k in range(3)]
        return sorted(z for z in roots if z > B)

    def _state(self, T, P, x, phase):
        """Z, ln phi and the mixture parameters for the root of the phase (MINGIBBSPH: the stable root)."""
        n = sum(x)
        x = [xi / n for xi in x]
        am, dam, bm, s = self._mix(T, x)
        A, B = am * P / (R * T) ** 2, bm * P / (R * T)
        roots = self._roots(A, B)
        best = None
        for Z in ([roots[0]] if phase == self.LIQPH else [roots[-1]] if phase == self.VAPPH else roots):
            L = math.log((Z + self.d1 * B) / (Z + self.d2 * B)) / (self.d1 - self.d2)
            lnphi = [self.bi[i] / bm * (Z - 1) - math.log(Z - B) - A / B * (2 * s[i] / am - self.bi[i] / bm) * L
                     for i in range(self.nc)]
            g = sum(x[i] * lnphi[i] for i in range(self.nc))
            if best is None or g < best[2]:
                best = (Z, lnphi, g, L, am, dam, bm, B)
        return best

    # ------------------------------------------------------------------ properties (as thermopack's thermo class)

    def thermo(self, temp, press, x, phase):
        """(ln phi,): fugacity coefficients of the phase."""
        return (self._state(temp, press, list(x), phase)[1],)

    def zfac(self, temp, press, x, phase):
        return (self._state(temp, press, list(x), phase)[0],)

    def enthalpy(self, temp, press, x, phase, residual=False):
        """(h,) in J/mol: residual part, plus the ideal-gas part from 298.15 K unless residual."""
        x = list(x)
        Z, lnphi, g, L, am, dam, bm, B = self._state(temp, press, x, phase)
        h = R * temp * (Z - 1) + (temp * dam - am) / bm * L
        if not residual:
            n = sum(x)
            h += sum(x[i] / n * self._hig(i, temp) for i in range(self.nc))
        return (h,)

    def entropy(self, temp, press, x, phase, residual=False):
        """(s,) in J/(mol K): residual part, plus the ideal-gas part from 298.15 K and 101325 Pa unless residual."""
        x = list(x)
        Z, lnphi, g, L, am, dam, bm, B = self._state(temp, press, x, phase)
        s = R * math.log(Z - B) + dam / bm * L
        if not residual:
            n = sum(x)
            s += sum(x[i] / n * (self._sig(i, temp) - R * math.log(press / P0) - (R * math.log(x[i] / n) if x[i] > 0 else 0))
                     for i in range(self.nc))
        return (s,)

    def _hig(self, i, T):
        a, b, c, d = self.cp[i]
        F = lambda t: a * t + b * t ** 2 / 2 + c * t ** 3 / 3 + d * t ** 4 / 4
        return F(T) - F(T0)

    def _sig(self, i, T):
        a, b, c, d = self.cp[i]
        F = lambda t: a * math.log(t) + b * t + c * t ** 2 / 2 + d * t ** 3 / 3
        return F(T) - F(T0)

    # ------------------------------------------------------------------ equilibrium

    def _wilson(self, T, P):
        return [self.pc[i] / P * math.exp(5.373 * (1 + self.w[i]) * (1 - self.tc[i] / T)) for i in range(self.nc)]

    @staticmethod
    def _rr(z, K):
        f = lambda b: sum(zi * (k - 1) / (1 + b * (k - 1)) for zi, k in zip(z, K))
        if f(0.0) <= 0:
            return 0.0
        if f(1.0) >= 0:
            return 1.0
        lo, hi = 0.0, 1.0
        for _ in range(200):
            mid = 0.5 * (lo + hi)
            if f(mid) > 0:
                lo = mid
            else:
                hi = mid
        return 0.5 * (lo + hi)

    def two_phase_tpflash(self, temp, press, z):
        """TP flash by successive substitution on K = phi_L/phi_V with the Rachford-Rice split."""
        z = list(z)
        n = sum(z)
        z = [zi / n for zi in z]
        K = self._wilson(temp, press)
        for _ in range(500):
            beta = self._rr(z, K)
            x = [zi / (1 + beta * (k - 1)) for zi, k in zip(z, K)]
            y = [k * xi for k, xi in zip(K, x)]
            sx, sy = sum(x), sum(y)
            x, y = [v / sx for v in x], [v / sy for v in y]
            Knew = [math.exp(a - b) for a, b in zip(self._state(temp, press, x, self.LIQPH)[1], self._state(temp, press, y, self.VAPPH)[1])]
            err = max(abs(math.log(a / b)) for a, b in zip(Knew, K))
            K = Knew
            if err < 1e-10:
                break
        beta = self._rr(z, K)
        if beta <= 0 or beta >= 1 or max(abs(math.log(k)) for k in K) < 1e-6:
            beta = 1.0 if beta >= 1 else 0.0 if beta <= 0 else (1.0 if self._state(temp, press, z, self.MINGIBBSPH)[0] > 0.5 else 0.0)
            return FlashResult(list(z), list(z), beta)
        x = [zi / (1 + beta * (k - 1)) for zi, k in zip(z, K)]
        y = [k * xi for k, xi in zip(K, x)]
        return FlashResult(x, y, beta)

    def _residuals(self, X, z, beta):
        """Saturation equations in X = (ln K..., ln T, ln P): ln K + ln phi(incipient or feed) ... and sum(y - x) = 0."""
        n = self.nc
        K = [math.exp(v) for v in X[:n]]
        T, P = math.exp(X[n]), math.exp(X[n + 1])
        if beta == 0:
            x, y = z, [k * zi for k, zi in zip(K, z)]
        else:
            x, y = [zi / k for k, zi in zip(K, z)], z
        lv = self._state(T, P, y, self.MINGIBBSPH)[1]
        ll = self._state(T, P, x, self.MINGIBBSPH)[1]
        return [X[i] + lv[i] - ll[i] for i in range(n)] + [sum(y) - sum(x)]

    def _newton(self, X, z, beta, s, S):
        """Solves the saturation equations with X[s] = S; returns (X, iterations) or None."""
        X = list(X)
        X[s] = S
        for it in range(1, 40):
            F = self._residuals(X, z, beta) + [X[s] - S]
            if max(abs(f) for f in F) < 1e-9:
                return X, it
            J = self._jacobian(X, z, beta, s, F)
            dX = _solve(J, [-f for f in F])
            if dX is None:
                return None
            lim = max(1.0, max(abs(d) for d in dX) / 0.5)
            X = [a + d / lim for a, d in zip(X, dX)]
        return None

    def _jacobian(self, X, z, beta, s, F):
        m = len(X)
        J = [[0.0] * m for _ in range(m)]
        for j in range(m):
            Xp = list(X)
            h = 1e-7 * max(1.0, abs(X[j]))
            Xp[j] += h
            Fp = self._residuals(Xp, z, beta)
            for i in range(m - 1):
                J[i][j] = (Fp[i] - F[i]) / h
        J[m - 1][s] = 1.0
        return J

    def _saturation(self, z, beta, T=None, P=None):
        """Bubble (beta 0) or dew (beta 1) point at the given T or P: (value, incipient phase composition)."""
        z = list(z)
        n = sum(z)
        z = [zi / n for zi in z]
        nc = self.nc
        if P is not None:
            # Wilson K-values at a temperature bracketed by bisection, as the start.
            lo, hi = 20.0, 2000.0
            for _ in range(100):
                T = math.sqrt(lo * hi)
                K = self._wilson(T, P)
                f = sum(zi * k for zi, k in zip(z, K)) - 1 if beta == 0 else 1 - sum(zi / k for zi, k in zip(z, K))
                if f > 0:
                    hi = T
                else:
                    lo = T
            s, S = nc + 1, math.log(P)
        else:
            K = self._wilson(T, 1.0)
            P = 1.0 / sum(zi / k for zi, k in zip(z, K)) if beta == 1 else sum(zi * k for zi, k in zip(z, K))
            s, S = nc, math.log(T)
        K = self._wilson(T, P)
        r = self._newton([math.log(k) for k in K] + [math.log(T), math.log(P)], z, beta, s, S)
        if r is None or max(abs(v) for v in r[0][:nc]) < 1e-5:
            raise RuntimeError("thermopack stand-in: saturation point not found")
        X = r[0]
        K = [math.exp(v) for v in X[:nc]]
        inc = [k * zi for k, zi in zip(K, z)] if beta == 0 else [zi / k for k, zi in zip(K, z)]
        si = sum(inc)
        return math.exp(X[nc + 1] if s == nc else X[nc]), [v / si for v in inc]

    def bubble_temperature(self, press, z):
        return self._saturation(z, 0, P=press)

    def dew_temperature(self, press, z):
        return self._saturation(z, 1, P=press)

    def bubble_pressure(self, temp, z):
        return self._saturation(z, 0, T=temp)

    def dew_pressure(self, temp, z):
        return self._saturation(z, 1, T=temp)

    def get_envelope_twophase(self, initial_pressure, z, maximum_pressure=1.5e7, minimum_temperature=None, step_size=None, calc_v=False):
        """The two-phase envelope (T, P) traced from the dew point at initial_pressure through the critical
        point down the bubble line, by continuation in (ln K, ln T, ln P) with the dew equations (Michelsen)."""
        return self._envelope(list(z), initial_pressure, maximum_pressure, minimum_temperature)[:2]

    def _envelope(self, z, p0, pmax, tmin):
        n = sum(z)
        z = [zi / n for zi in z]
        nc = self.nc
        T, x = self.dew_temperature(p0, z)
        X = [math.log(zi / xi) for zi, xi in zip(z, x)] + [math.log(T), math.log(p0)]
        Ts, Ps, crit, tangent, h = [T], [p0], None, None, 0.05
        s = nc + 1
        for _ in range(2000):
            F = self._residuals(X, z, 1)
            J = self._jacobian(X, z, 1, s, F)
            e = [0.0] * (nc + 1) + [1.0]
            t = _solve(J, e)
            norm = math.sqrt(sum(v * v for v in t))
            t = [v / norm for v in t]
            if tangent is None:
                t = [v if t[nc + 1] > 0 else -v for v in t]
            elif sum(a * b for a, b in zip(t, tangent)) < 0:
                t = [-v for v in t]
            tangent = t
            s = max(range(nc + 2), key=lambda i: abs(t[i]))
            r = None
            while r is None and h > 1e-4:
                Xp = [a + h * b / abs(t[s]) for a, b in zip(X, t)]
                r = self._newton(Xp, z, 1, s, Xp[s])
                if r is None:
                    h /= 2
            if r is None:
                break
            Xn, its = r
            if X[0] * Xn[0] < 0 and crit is None:
                f = X[0] / (X[0] - Xn[0])
                crit = (math.exp(X[nc] + f * (Xn[nc] - X[nc])), math.exp(X[nc + 1] + f * (Xn[nc + 1] - X[nc + 1])))
            X = Xn
            h = min(0.2, h * 1.5) if its < 4 else h
            T, P = math.exp(X[nc]), math.exp(X[nc + 1])
            if P < p0 or P > pmax or (tmin is not None and T < tmin):
                break
            Ts.append(T)
            Ps.append(P)
        return Ts, Ps, crit

    def critical(self, n, temp=0.0, v=0.0, tol=1.0e-7, v_min=None):
        """(Tc, Vc, Pc) of the mixture: where the envelope's K-values pass 1; Vc from the equation of state."""
        z = list(n)
        crit = self._envelope(z, 1e5, 1.5e8, None)[2]
        if crit is None:
            raise RuntimeError("thermopack stand-in: critical point not found")
        Tc, Pc = crit
        Zc = self._state(Tc, Pc, z, self.MINGIBBSPH)[0]
        return Tc, Zc * R * Tc / Pc, Pc


def _solve(A, b):
    """Gaussian elimination with partial pivoting; None when singular."""
    m = len(b)
    M = [list(row) + [bi] for row, bi in zip(A, b)]
    for c in range(m):
        p = max(range(c, m), key=lambda r: abs(M[r][c]))
        if abs(M[p][c]) < 1e-300:
            return None
        M[c], M[p] = M[p], M[c]
        for r in range(c + 1, m):
            f = M[r][c] / M[c][c]
            for k in range(c, m + 1):
                M[r][k] -= f * M[c][k]
    x = [0.0] * m
    for r in range(m - 1, -1, -1):
        x[r] = (M[r][m] - sum(M[r][k] * x[k] for k in range(r + 1, m))) / M[r][r]
    return x


class PengRobinson78(cubic):
    """Peng-Robinson with the 1978 alpha correlation."""

    def __init__(self, comps, parameter_reference="Default"):
        m = lambda w: 0.37464 + 1.54226 * w - 0.26992 * w * w if w <= 0.491 else 0.379642 + 1.48503 * w - 0.164423 * w * w + 0.016666 * w ** 3
        super().__init__(comps, 1 + math.sqrt(2), 1 - math.sqrt(2), 0.45724, 0.07780, m)


class SoaveRedlichKwong(cubic):
    def __init__(self, comps, parameter_reference="Default"):
        super().__init__(comps, 1.0, 0.0, 0.42748, 0.08664, lambda w: 0.480 + 1.574 * w - 0.176 * w * w)
