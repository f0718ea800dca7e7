/*
 * A console demo loads the database from a path resolved against the executable's directory,
 * prints its summary, and then runs six demos. The demos cover reference parameters, τ(T) for
 * NaCl, electrolyte–electrolyte pairs, a search by ion, a τ dictionary for NaCl and KCl at 350 K,
 * and the reference list. Only a missing file is handled. Any other load or lookup error ends the
 * program with an exception.
 */
using System;
using System.IO;
using System.Linq;
using ENRTLData;

namespace ENRTLData
{
    class Program
    {
        static void Main(string[] args)
        {
            // UTF-8 output lets τ and the box-drawing characters print correctly.
            Console.OutputEncoding = System.Text.Encoding.UTF8;

            string dbPath = args.Length > 0 ? args[0] : "enrtl_parameters.json";

            ENRTLDatabase db;
            try
            {
                // Path.Combine returns dbPath unchanged when it is absolute. A relative path
                // resolves against the executable's folder, not the working directory.
                var path = Path.Combine(
                    Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location),
                    dbPath);

                db = ENRTLDatabase.LoadFromFile(path);
            }
            catch (FileNotFoundException)
            {
                // The message shows the argument as given, not the combined path that was checked.
                Console.WriteLine($"[ERROR] '{dbPath}' not found.");
                Console.WriteLine("Usage: dotnet run -- <path/enrtl_parameters.json>");
                return;
            }

            db.PrintSummary();

            // ------------------------------------------------------
            // Demo 1 — static reference parameters at 298.15 K
            // ------------------------------------------------------
            Console.WriteLine("\n── Demo 1: reference parameters (298.15 K) ──");
            // GetPair throws if any of these salts is absent, which ends the demo.
            foreach (var s in new[] { "NaCl", "CaCl2", "Na2SO4", "MgSO4", "H2SO4" })
                Console.WriteLine($"  {db.GetPair(s)}");

            // ------------------------------------------------------
            // Demo 2 — temperature-corrected parameters
            // ------------------------------------------------------
            Console.WriteLine("\n── Demo 2: τ(T) for NaCl ──");
            Console.WriteLine($"  {"T [K]",-10} {"tau(w,ca)",12} {"tau(ca,w)",12} {"G(w,ca)",10} {"T-dep?"}");
            Console.WriteLine("  " + new string('─', 58));
            // If NaCl has no temperature data, each row shows T = 298.15 and "no", and an INFO
            // line prints before every row.
            foreach (double T in new[] { 298.15, 323.15, 373.15, 423.15 })
            {
                var res = db.GetTauAtT("NaCl", T);
                Console.WriteLine($"  {res.T,-10:F2} {res.TauWaterCa,12:F5} {res.TauCaWater,12:F5}" +
                                  $" {res.GWaterCa,10:F5} {(res.IsTemperatureCorrected ? "yes" : "no")}");
            }

            // ------------------------------------------------------
            // Demo 3 — electrolyte–electrolyte pairs
            // ------------------------------------------------------
            Console.WriteLine("\n── Demo 3: electrolyte–electrolyte pairs ──");
            db.PrintElectrolytePairs();

            // ------------------------------------------------------
            // Demo 4 — look up everything containing Na+
            // ------------------------------------------------------
            Console.WriteLine("\n── Demo 4: salts containing Na+ ──");
            // "Na+" must match the stored ion string exactly apart from case.
            foreach (var p in db.GetPairsContainingIon("Na+"))
                Console.WriteLine($"  {p.Salt,-12} ({p.ChargeType})  tau_w_ca={p.TauWaterCa:F4}");

            // ------------------------------------------------------
            // Demo 5 — build tau dictionary
            // ------------------------------------------------------
            Console.WriteLine("\n── Demo 5: τ dictionary → ENRTLEngine (NaCl+KCl, 350 K) ──");
            // A salt absent from the database is left out of the dictionary without an error.
            var tau = db.BuildTauDictionary(new[] { "NaCl", "KCl" }, T: 350.0);
            // Entries are sorted by source species only, so entries with the same source stay in
            // dictionary order.
            foreach (var kv in tau.OrderBy(kv => kv.Key.Item1))
                Console.WriteLine($"  tau[{kv.Key.Item1,8}, {kv.Key.Item2,8}] = {kv.Value,8:F5}");

            // ------------------------------------------------------
            // Demo 6 — source references
            // ------------------------------------------------------
            Console.WriteLine("\n── Demo 6: primary references ──");
            foreach (var kv in db.Metadata.References)
                Console.WriteLine($"  [{kv.Key,-8}] {kv.Value}");

            Console.WriteLine();
            // This waits for a key so a console window stays open. ReadKey throws when input is
            // redirected.
            Console.ReadKey();
        }
    }
}
