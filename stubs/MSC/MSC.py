#!/usr/bin/env python3
"""Stand-in for the microgrid sizing (MSC) optimization model and its solver run (Python standard library only).

The real model is a mixed-integer program solved through Pyomo, which cannot be had here. This plain program
reads the same data file (MSCInputTemplate.dat filled in by MSCInputWriter) and writes its results in the layout
of a Pyomo JSON results file, Solution[1].Variable.<name>.Value, which MSCConstraint reads. It solves nothing:
it prices a typical year (12 months x 7 day types x 24 hours, each weighted by its number of days) at the
utility's rates, and sizes each technology the data allows by trying a few sizes between its purchase limits and
keeping the cheapest, one technology at a time. Not priced: contract and standby charges, the DERs' annual-hours
limits and minimum loads per unit, battery self-discharge.
Usage: MSC.py [--solver=NAME] [--json] --save-results=OUT.json DATA.dat
"""
import argparse, json, re, sys

def read_dat(path):
    """param/set statements -> {name: [tokens]} (numbers as floats)."""
    text = re.sub(r"#[^\n]*", "", open(path, encoding="cp1252").read())
    data = {}
    for stmt in text.split(";"):
        m = re.match(r"\s*(param|set)\s+(\w+)\s*:=(.*)", stmt, re.S)
        if m:
            data[m.group(2)] = [float(t) for t in m.group(3).split()]
    return data

def rows(data, name, width):
    vals = data.get(name, [])
    return [vals[k:k + width] for k in range(0, len(vals) - width + 1, width)]

def table(data, name, width):
    """Rows keyed by all but their last column: {(k1, ...): value}."""
    return {tuple(int(x) for x in r[:-1]): r[-1] for r in rows(data, name, width)}

def scalar(data, name, default=0.0):
    return data.get(name, [default])[0] if data.get(name) else default

def crf(rate, life):
    """Capital recovery factor: the share of a purchase paid each year over its life."""
    life = max(life, 1.0)
    return 1.0 / life if rate <= 0 else rate * (1 + rate) ** life / ((1 + rate) ** life - 1)

# Days of each day type (1 Sunday .. 7 Saturday) in each month of a 365-day year that starts on a Monday.
MONTH_DAYS = [31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31]
DAYS, _first = {}, 1
for _m, _n in enumerate(MONTH_DAYS, 1):
    for _d in range(_n):
        DAYS[(_m, (_first + _d) % 7 + 1)] = DAYS.get((_m, (_first + _d) % 7 + 1), 0) + 1
    _first = (_first + _n) % 7

class Site:
    def __init__(self, d):
        self.d = d
        self.load = {}
        for r in rows(d, "Load", 5):
            k = (int(r[1]), int(r[2]), int(r[3]))
            self.load[k] = self.load.get(k, 0.0) + r[4]
        self.period = {(m, h): p for (m, h, p), inc in table(d, "Period", 4).items() if inc}
        self.dtype = {(m, h): t for (m, h, t), inc in table(d, "Demand", 4).items() if inc}
        self.erate, self.mdr, self.ddr = table(d, "ElectricityRate", 3), table(d, "MonthlyDemandRates", 3), table(d, "DailyDemandRates", 3)
        self.px, self.ng, self.sun = table(d, "PX", 4), table(d, "NGBasicPrice", 2), table(d, "SolarInsolation", 3)
        self.wind = table(d, "WindCapacity", 4)
        self.ir = scalar(d, "IntRate")
        self.I, self.I_NG, self.W = [int(i) for i in d.get("I", [])], [int(i) for i in d.get("I_NG", [])], [int(w) for w in d.get("W", [])]
        self.cont = {n: table(d, n, 2) for n in ("FixedCost", "FixedMaintenance", "VariableCost", "Lifetime_l", "MaxCapacity", "MinCapacity", "AllowPurchase", "MustPurchase")}
        self.der = {n: table(d, n, 2) for n in ("CapCost_i", "OMFix_i", "OMVar_i", "Maxp_i", "E", "Lifetime_i", "MaxPurchase", "MinPurchase", "OtherFuelPrice")}
        self.wnd = {n: table(d, n, 2) for n in ("Maxp_w", "MaxWindPurchase", "MinWindPurchase", "Lifetime_w", "WindCapCost", "WindMaintCost")}

    def rate(self, m, h):
        return self.erate.get((m, self.period.get((m, h), 0)), 0.0)

    def fuel(self, i, m):
        """Cost of a kWh out of DER i in month m: its fuel (per kWh of fuel) over its efficiency, and its O&M."""
        price = self.ng.get((m,), 0.0) if i in self.I_NG else self.der["OtherFuelPrice"].get((i,), 0.0)
        return price / max(self.der["E"].get((i,), 1.0), 1e-6) + self.der["OMVar_i"].get((i,), 0.0)

    def cost(self, x):
        """Annual costs of the purchases x: {'pv': kW, 'bp': kW, 'be': kWh, ('der', i): units, ('w', w): units}."""
        d, c = self.d, self.cont
        eta = scalar(d, "FlowBatteryEfficiencyCharge", 1) * scalar(d, "FlowBatteryEfficiencyDischarge", 1)
        usable = x["be"] * (1 - scalar(d, "FlowBatteryMinStateofCharge")) * scalar(d, "FlowBatteryEfficiencyDischarge", 1)
        bvar = c["VariableCost"].get((3,), 0) + c["VariableCost"].get((4,), 0)
        energy = demand = der_cost = grid_kwh = ng_kwh = batt_var = 0.0
        peaks = {}
        for (m, dt), n in DAYS.items():
            net = []
            for h in range(1, 25):
                v = self.load.get((m, dt, h), 0.0) - x["pv"] * self.sun.get((m, h), 0.0)
                v -= sum(x[("w", w)] * self.wind.get((w, m, h), 0.0) for w in self.W)
                for i in self.I:                      # run a DER where its kWh is cheaper than the grid's
                    if v > 0 and self.fuel(i, m) < self.rate(m, h):
                        out = min(v, x[("der", i)] * self.der["Maxp_i"].get((i,), 0.0))
                        v -= out
                        der_cost += n * out * self.fuel(i, m)
                        if i in self.I_NG:
                            ng_kwh += n * out / max(self.der["E"].get((i,), 1.0), 1e-6)
                net.append(v)
            rates = [self.rate(m, h) for h in range(1, 25)]
            lo, hi = min(rates), max(rates)
            cheap = [h for h in range(24) if rates[h] == lo]
            if usable > 0 and hi * eta > lo + bvar:      # shift energy from the cheapest hours to the dearest
                left = min(usable, x["bp"] * len(cheap) * eta)
                day = left
                for h in sorted((h for h in range(24) if rates[h] == hi), key=lambda h: -net[h]):
                    out = min(left, x["bp"], max(net[h], 0.0))
                    net[h] -= out
                    left -= out
                need = (day - left) / eta
                for h in sorted(cheap, key=lambda h: net[h]):  # charge in the cheap hours of least load
                    net[h], need = net[h] + min(need, x["bp"]), need - min(need, x["bp"])
                batt_var += n * (day - left) * bvar
            for h in range(1, 25):
                v = net[h - 1]
                sale = 0.0 if scalar(d, "ConstrainSales") else scalar(d, "Xex") if scalar(d, "UseXex") else self.px.get((m, dt, h), 0.0)
                energy += n * v * (self.rate(m, h) if v > 0 else sale)    # a surplus is sold, or spilled
                grid_kwh += n * max(v, 0.0)
                t = self.dtype.get((m, h))
                if t:
                    peaks[(m, t)] = max(peaks.get((m, t), 0.0), v)
            for t in set(self.dtype.get((m, h)) for h in range(1, 25)) - {None}:
                demand += n * self.ddr.get((m, t), 0.0) * max([net[h - 1] for h in range(1, 25) if self.dtype.get((m, h)) == t] + [0.0])
        demand += sum(self.mdr.get(k, 0.0) * max(v, 0.0) for k, v in peaks.items())
        capital, annualized, fixed_om = self.capital(x)
        fees = 12 * scalar(d, "MonthlyFeeElectric") + (12 * scalar(d, "MonthlyFeeNGBasic") if any(x[("der", i)] for i in self.I_NG) else 0)
        carbon = scalar(d, "CTax") * (scalar(d, "MktCRate") * grid_kwh + scalar(d, "NGCarbonEmissionsRate") * ng_kwh)
        operating = energy + demand + fees + carbon + der_cost + batt_var + fixed_om
        return {"operating": operating, "capital": capital, "annualized": annualized, "total": operating + annualized}

    def capital(self, x):
        """Purchase cost, its annualized share and the yearly fixed O&M of x."""
        c, g = self.cont, lambda t, n, k, dflt=0.0: t[n].get((k,), dflt)
        items = [(x[key], g(c, "FixedCost", k), g(c, "Lifetime_l", k, 20), g(c, "FixedMaintenance", k)) for key, k in (("pv", 6), ("bp", 4), ("be", 3))]
        items += [(x[("der", i)] * g(self.der, "Maxp_i", i), g(self.der, "CapCost_i", i), g(self.der, "Lifetime_i", i, 20), g(self.der, "OMFix_i", i)) for i in self.I]
        items += [(x[("w", w)] * g(self.wnd, "Maxp_w", w), g(self.wnd, "WindCapCost", w), g(self.wnd, "Lifetime_w", w, 20), g(self.wnd, "WindMaintCost", w)) for w in self.W]
        return (sum(size * cost for size, cost, _, _ in items), sum(size * cost * crf(self.ir, life) for size, cost, life, _ in items),
                sum(size * om for size, _, _, om in items))

    def choices(self):
        """Per technology, the sizes the data allows: a few between the limits, or whole units."""
        c, out = self.cont, {}
        for key, k in (("pv", 6), ("bp", 4)):
            lo, hi = c["MinCapacity"].get((k,), 0.0), c["MaxCapacity"].get((k,), 0.0)
            if not c["AllowPurchase"].get((k,), 0) or hi <= 0:
                out[key] = [0.0]
            else:
                out[key] = sorted(set(lo + (hi - lo) * s / 4 for s in range(5)) - ({0.0} if c["MustPurchase"].get((k,), 0) else set()))
        for i in self.I:
            out[("der", i)] = list(range(int(self.der["MinPurchase"].get((i,), 0)), int(self.der["MaxPurchase"].get((i,), 0)) + 1)) or [0]
        for w in self.W:
            out[("w", w)] = list(range(int(self.wnd["MinWindPurchase"].get((w,), 0)), int(self.wnd["MaxWindPurchase"].get((w,), 0)) + 1)) or [0]
        return out

    def size(self):
        ratio = scalar(self.d, "BatteryPowerEnergyRatio", 1) or 1
        emin, emax = self.cont["MinCapacity"].get((3,), 0.0), self.cont["MaxCapacity"].get((3,), 0.0)
        opts = self.choices()
        x = {k: v[0] for k, v in opts.items()}
        fill = lambda x: dict(x, be=min(max(x["bp"] / ratio, emin), emax) if x["bp"] > 0 else 0.0)
        payback = scalar(self.d, "MaxPaybackPeriod", 1e9)
        for _ in range(2):                             # two rounds, as the technologies interact
            for k, sizes in opts.items():
                best, best_cost = x[k], self.cost(fill(x))
                for s in sizes:
                    trial = fill({**x, k: s})
                    r = self.cost(trial)
                    saving = best_cost["operating"] - r["operating"]
                    extra = r["capital"] - best_cost["capital"]
                    if r["total"] < best_cost["total"] and (extra <= 0 or (saving > 0 and extra / saving <= payback)):
                        best, best_cost = s, r
                x[k] = best
        return fill(x)

def main():
    p = argparse.ArgumentParser(description="Stand-in for the MSC sizing model run.")
    p.add_argument("--solver", default="none")
    p.add_argument("--json", action="store_true")
    p.add_argument("--save-results", required=True)
    p.add_argument("data")
    a = p.parse_args()
    site = Site(read_dat(a.data))
    x = site.size()
    r = site.cost(x)
    base = scalar(site.d, "BaseCaseCost")
    var = {"TotalEnergyCost": r["total"], "AnnualizedCapitalCost": r["annualized"], "UpfrontCapitalCost": r["capital"],
           "AnnualSavings": base - r["operating"] if base > 0 else 0.0,
           "Capacity[3]": x["be"], "Capacity[4]": x["bp"], "Capacity[6]": x["pv"]}
    var.update({"DERInvestment[%d]" % i: float(x[("der", i)]) for i in site.I})
    var.update({"WindInvestment[%d]" % w: float(x[("w", w)]) for w in site.W})
    for k, v in var.items():
        print("%s = %.4f" % (k, v))
    results = {"Problem": [{"Name": "MSC stand-in", "Sense": "minimize", "Upper bound": r["total"]}],
               "Solver": [{"Status": "ok", "Termination condition": "other", "Message": "stand-in sizing rule; solver %s not called" % a.solver}],
               "Solution": [{"number of solutions": 1, "number of solutions displayed": 1},
                            {"Status": "feasible", "Objective": {"TotalEnergyCost": {"Value": r["total"]}},
                             "Variable": {k: {"Value": v} for k, v in var.items()}, "Constraint": {}}]}
    with open(a.save_results, "w") as f:
        json.dump(results, f, indent=2)
    return 0

if __name__ == "__main__":
    sys.exit(main())
