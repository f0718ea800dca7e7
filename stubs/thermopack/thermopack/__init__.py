# Stand-in for the Python package thermopack (not to be had here): only what 019 and 020 call, in pure
# Python (standard library): the cubic equations of state of thermopack.cubic (PR78 and SRK), TP flash,
# bubble/dew temperature and pressure, the two-phase envelope, the critical point, fugacity coefficients,
# enthalpy, entropy and Z. SI units as thermopack: K, Pa, mol, J.
