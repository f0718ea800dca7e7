/*
 * Keeps an editable in-memory copy of the Extended UNIQUAC parameter database for one property
 * package: species with r, q and charge, pairwise interaction terms U0/UT, the coordination number
 * and the Debye-Hückel settings. The copy is loaded on construction from the package's custom JSON
 * if one is enabled, otherwise from a JSON file next to the assembly, otherwise as a new database.
 * Fluent setters change only this copy, and the package sees the edits only after Apply writes the
 * whole copy back as JSON and enables it. Reset clears that override and reloads. All name lookups
 * ignore case, and an interaction pair matches in either order.
 */
using System;
using ExUNIQUACData;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{

    // ---------------------------------------------------------------------- //
    //  ExUNIQUACParameterEditor                                             //
    // ---------------------------------------------------------------------- //

    public class ExUNIQUACParameterEditor
    {
        // ------------------------------------------------------------------ //
        //  Construction                                                       //
        // ------------------------------------------------------------------ //

        private readonly ExtendedUNIQUACPropertyPackage _pp;
        /// <summary>
        /// Not readonly because Reset, LoadJson and LoadFile replace the whole database, so a list
        /// taken earlier from Species or Interactions still points at the old database afterwards.
        /// </summary>
        private ExUNIQUACDatabase _db;

        /// <summary>
        /// Loads the database at once, so the editor starts from whatever the package currently
        /// uses.
        /// </summary>
        internal ExUNIQUACParameterEditor(ExtendedUNIQUACPropertyPackage pp)
        {
            _pp = pp;
            _db = LoadDatabase(pp);
        }

        /// <summary>
        /// Sources are tried in this order: the package's custom JSON, but only when
        /// UseCustomParameters is set and the JSON is not blank; then the shipped file; then a new
        /// ExUNIQUACDatabase, so a missing file gives an empty start instead of an error.
        /// </summary>
        private static ExUNIQUACDatabase LoadDatabase(Electrolytes.PropertyPackages.ExtendedUNIQUACPropertyPackage pp)
        {
            // If the package already has a custom JSON override, start there
            if (pp.UseCustomParameters && !string.IsNullOrWhiteSpace(pp.CustomParametersJson))
                return ExUNIQUACJsonHelper.LoadFromJson(pp.CustomParametersJson);

            // Otherwise load from the shipped json file
            string dllDir = System.IO.Path.GetDirectoryName(
                System.Reflection.Assembly.GetExecutingAssembly().Location) ?? "";

            // The assembly's own directory is checked before its exUNIQUAC subfolder, and the
            // first file that exists wins.
            string[] candidates = {
                System.IO.Path.Combine(dllDir, "ExtendedUNIQUAC_Parameters.json"),
                System.IO.Path.Combine(dllDir, "exUNIQUAC", "ExtendedUNIQUAC_Parameters.json")
            };

            foreach (string path in candidates)
                if (System.IO.File.Exists(path))
                    return ExUNIQUACJsonHelper.LoadFromFile(path);

            return new ExUNIQUACDatabase();
        }

        // ------------------------------------------------------------------ //
        //  Species CRUD                                                       //
        // ------------------------------------------------------------------ //

        public ExUNIQUACParameterEditor SetSpecies(string formula, double r, double q,
                                       string name = null, string type = null,
                                       int charge = 0,
                                       string source = null, string notes = null)
        {
            // Blank or whitespace formulas are rejected so every stored species can be found again
            // by formula.
            if (string.IsNullOrWhiteSpace(formula))
                throw new ArgumentException("Species formula is required.", nameof(formula));

            // This is an upsert, and the match ignores case, so "Cl-" and "cl-" edit the same
            // entry while the entry keeps the spelling it was first stored with.
            var entry = FindSpecies(formula);
            if (entry == null)
            {
                entry = new ExUNIQUACSpeciesEntry { Formula = formula };
                _db.Species.Add(entry);
            }
            // R, Q and Charge are always overwritten, and charge defaults to 0, so updating an ion
            // without passing its charge resets it to neutral.
            entry.R = r; entry.Q = q;
            entry.Charge = charge;
            // Text fields change only when a non-null value is passed, so null keeps the old text
            // and an empty string is needed to clear it.
            if (name != null) entry.Name = name;
            if (type != null) entry.Type = type;
            if (source != null) entry.Source = source;
            if (notes != null) entry.Notes = notes;
            return this;
        }

        /// <summary>Add a species but leave r and q unknown (null).</summary>
        public ExUNIQUACParameterEditor SetSpeciesUnknownRQ(string formula,
                                                string name = null, string type = null,
                                                int charge = 0,
                                                string source = null, string notes = null)
        {
            if (string.IsNullOrWhiteSpace(formula))
                throw new ArgumentException("Species formula is required.", nameof(formula));

            var entry = FindSpecies(formula);
            if (entry == null)
            {
                entry = new ExUNIQUACSpeciesEntry { Formula = formula };
                _db.Species.Add(entry);
            }
            // Existing values are cleared too, so this turns a known species back into one with
            // null r and q.
            entry.R = null; entry.Q = null;
            entry.Charge = charge;
            if (name != null) entry.Name = name;
            if (type != null) entry.Type = type;
            if (source != null) entry.Source = source;
            if (notes != null) entry.Notes = notes;
            return this;
        }

        public ExUNIQUACParameterEditor RemoveSpecies(string formula)
        {
            // Removes every entry whose formula matches, ignoring case, and does nothing if there
            // is none.
            _db.Species.RemoveAll(s => CI(s.Formula, formula));
            return this;
        }

        /// <summary>
        /// Throws when the formula is absent, so callers that are unsure should check HasSpecies
        /// first.
        /// </summary>
        public ExUNIQUACSpeciesEntry GetSpecies(string formula)
            => FindSpecies(formula)
               ?? throw new System.Collections.Generic.KeyNotFoundException(
                   $"Species '{formula}' not found in the Extended UNIQUAC database.");

        public bool HasSpecies(string formula) => FindSpecies(formula) != null;

        /// <summary>
        /// Exposes the current database's list itself, not a snapshot, so later edits show through
        /// it until the database is replaced.
        /// </summary>
        public System.Collections.Generic.IReadOnlyList<ExUNIQUACSpeciesEntry>
            Species => _db.Species;

        // ------------------------------------------------------------------ //
        //  Interaction parameter CRUD                                         //
        // ------------------------------------------------------------------ //

        public ExUNIQUACParameterEditor SetInteraction(string species1, string species2,
                                           double u0, double uT,
                                           string source = null, string notes = null)
        {
            // These blank checks exist only here; SetInteractionUnknown stores whatever names it
            // is given.
            if (string.IsNullOrWhiteSpace(species1))
                throw new ArgumentException("Species1 formula is required.", nameof(species1));
            if (string.IsNullOrWhiteSpace(species2))
                throw new ArgumentException("Species2 formula is required.", nameof(species2));

            // The lookup ignores order, so setting (B, A) after (A, B) updates the same entry and
            // keeps its original Key and species order.
            var entry = FindInteraction(species1, species2);
            if (entry == null)
            {
                // Key joins the names exactly as passed, with '|' between them, e.g. "H+|Cl-".
                entry = new ExUNIQUACInteractionEntry { Key = $"{species1}|{species2}", Species1 = species1, Species2 = species2 };
                _db.Interactions.Add(entry);
            }
            // Both terms are always replaced, and Source and Notes follow the same null-keeps-old
            // rule as species.
            entry.U0 = u0; entry.UT = uT;
            if (source != null) entry.Source = source;
            if (notes != null) entry.Notes = notes;
            return this;
        }

        /// <summary>Add or update an interaction but mark it as unknown (null U0/UT).</summary>
        public ExUNIQUACParameterEditor SetInteractionUnknown(string species1, string species2,
                                                  string source = null, string notes = null)
        {
            // Uses the same order-insensitive upsert as SetInteraction, but nulls U0 and UT even
            // on an existing entry.
            var entry = FindInteraction(species1, species2);
            if (entry == null)
            {
                entry = new ExUNIQUACInteractionEntry { Key = $"{species1}|{species2}", Species1 = species1, Species2 = species2 };
                _db.Interactions.Add(entry);
            }
            entry.U0 = null; entry.UT = null;
            if (source != null) entry.Source = source;
            if (notes != null) entry.Notes = notes;
            return this;
        }

        public ExUNIQUACParameterEditor RemoveInteraction(string species1, string species2)
        {
            // Removes the pair in both orders, and any case variants, in one pass.
            _db.Interactions.RemoveAll(i =>
                (CI(i.Species1, species1) && CI(i.Species2, species2)) ||
                (CI(i.Species1, species2) && CI(i.Species2, species1)));
            return this;
        }

        public ExUNIQUACInteractionEntry GetInteraction(string species1, string species2)
            => FindInteraction(species1, species2)
               ?? throw new System.Collections.Generic.KeyNotFoundException(
                   $"Interaction '{species1}|{species2}' not found in the database.");

        public bool HasInteraction(string species1, string species2)
            => FindInteraction(species1, species2) != null;

        public System.Collections.Generic.IReadOnlyList<ExUNIQUACInteractionEntry>
            Interactions => _db.Interactions;

        // ------------------------------------------------------------------ //
        //  Scalar globals                                                     //
        // ------------------------------------------------------------------ //

        /// <summary>Set the coordination number z.</summary>
        public ExUNIQUACParameterEditor SetCoordinationNumber(double z)
        {
            // Stored as given, with no range check.
            _db.CoordinationNumber = z;
            return this;
        }

        /// <summary>
        /// Override the Debye-Hückel B parameter and the A(T) polynomial
        /// coefficients used in the long-range correction.
        /// </summary>
        public ExUNIQUACParameterEditor SetDebyeHuckel(double b = 1.5,
                                           double A0 = 1.131,
                                           double A1 = 0.001335,
                                           double A2 = 1.164e-5,
                                           double TRef = 273.15)
        {
            // Every field is written, so calling SetDebyeHuckel() with no arguments replaces the
            // loaded values with the defaults above.
            _db.DebyeHuckel.B      = b;
            _db.DebyeHuckel.A0     = A0;
            _db.DebyeHuckel.A1     = A1;
            _db.DebyeHuckel.A2     = A2;
            _db.DebyeHuckel.TRefK  = TRef;
            return this;
        }

        public ExUNIQUACDHParams DebyeHuckel => _db.DebyeHuckel;

        // ------------------------------------------------------------------ //
        //  Apply / reset / JSON I/O                                           //
        // ------------------------------------------------------------------ //

        public void Apply()
        {
            // Serializes the whole editor state, not only changed entries, and turns the override
            // on; edits made after this need another Apply.
            _pp.CustomParametersJson = ExUNIQUACJsonHelper.ToJson(_db);
            _pp.UseCustomParameters  = true;
        }

        public ExUNIQUACParameterEditor Reset()
        {
            // The package's override must be cleared before reloading, or LoadDatabase would read
            // the same custom JSON back instead of the shipped file; edits not yet applied are
            // lost.
            _pp.CustomParametersJson = "";
            _pp.UseCustomParameters  = false;
            _db = LoadDatabase(_pp);
            return this;
        }

        /// <summary>Export the current editor state as a JSON string.</summary>
        public string ToJson() => ExUNIQUACJsonHelper.ToJson(_db);

        /// <summary>Load parameters from a JSON string into the editor.</summary>
        public ExUNIQUACParameterEditor LoadJson(string json)
        {
            // Replaces the editor's whole database; the package is unaffected until Apply.
            _db = ExUNIQUACJsonHelper.LoadFromJson(json);
            return this;
        }

        /// <summary>Load parameters from a JSON file into the editor.</summary>
        public ExUNIQUACParameterEditor LoadFile(string path)
            => LoadJson(System.IO.File.ReadAllText(path));

        /// <summary>Save the current editor state to a JSON file.</summary>
        public ExUNIQUACParameterEditor SaveToFile(string path)
        {
            // Writes the editor's current state, including edits not yet applied, and overwrites
            // an existing file.
            System.IO.File.WriteAllText(path, ToJson());
            return this;
        }

        // ------------------------------------------------------------------ //
        //  Lookup helpers                                                     //
        // ------------------------------------------------------------------ //

        private ExUNIQUACSpeciesEntry FindSpecies(string formula)
            => _db.Species.Find(s => CI(s.Formula, formula));

        /// <summary>
        /// Returns the first entry matching (s1, s2) or (s2, s1), ignoring case.
        /// </summary>
        private ExUNIQUACInteractionEntry FindInteraction(string s1, string s2)
            => _db.Interactions.Find(i =>
                (CI(i.Species1, s1) && CI(i.Species2, s2)) ||
                (CI(i.Species1, s2) && CI(i.Species2, s1)));

        /// <summary>
        /// Ordinal, case-insensitive comparison; two null strings compare equal.
        /// </summary>
        private static bool CI(string a, string b)
            => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    }
}
