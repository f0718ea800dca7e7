/*
 * Wraps an eNRTL parameter database as an in-memory working copy that callers edit through chained
 * setters, with the option to write it back into an ElectrolyteNRTLPropertyPackage. The editor
 * loads the copy once when it is built. It takes the package's custom JSON if that is enabled and
 * non-blank, otherwise the first parameter file found beside the assembly, otherwise an empty
 * root. Salt-keyed setters, removers and lookups all act on that copy and match names
 * case-insensitively. Nothing reaches the package until Apply serializes the copy into
 * CustomParametersJson. The model-parameter setters are the exception and write to the package at
 * once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Newtonsoft.Json;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{
    /// <summary>
    /// 将 eNRTL 参数编辑功能作为扩展方法挂到 ElectrolyteNRTLPropertyPackage 实例上。
    ///
    /// 使用方式：
    ///   var editor = pp.Parameters();
    ///   editor.SetWaterPair("NACL", 7.39, -0.35, "Na", "Cl");
    ///   editor.SaveToFile("my_system.json");
    /// </summary>
    public static class ElectrolyteNRTLParameterExtensions
    {
        /// <summary>
        /// 获取参数编辑器，可链式调用并调用 SaveToFile() 落盘。
        /// 通过设置 PropertyPackage 的 UseCustomParameters=true 和 CustomParametersJson 来应用自定义参数。
        /// </summary>
        public static ENRTLParameterEditor Parameters(this ElectrolyteNRTLPropertyPackage pp)
        {
            // Every call builds a new editor with its own freshly loaded copy, so unapplied edits
            // made through one editor are invisible to another.
            return new ENRTLParameterEditor(pp);
        }
    }

    /// <summary>
    /// eNRTL 参数编辑器——修改只影响当前实例，不影响 DB 文件。
    /// Apply() 后由 PropertyPackage 读取 CustomParametersJson 作为自定义数据源。
    /// </summary>
    public class ENRTLParameterEditor
    {
        /// <summary>
        /// Model setters write straight to this package, while Apply and Reset change its
        /// custom-JSON fields.
        /// </summary>
        private readonly ElectrolyteNRTLPropertyPackage _pp;
        /// <summary>
        /// Replaced wholesale by LoadJson, LoadFile and Reset, so pair objects obtained before such
        /// a call no longer belong to the working copy.
        /// </summary>
        private ENRTLData.ENRTLDatabaseRoot _db;

        internal ENRTLParameterEditor(ElectrolyteNRTLPropertyPackage pp)
        {
            _pp = pp;
            // Loading happens only here and in Reset, so later changes to the package's JSON are
            // not seen by this editor otherwise.
            _db = LoadDatabase(pp);
        }

        /// <summary>
        /// Custom JSON wins only when the flag is true and the text is non-blank; for example, a
        /// true flag with JSON "   " still falls through to the files.
        /// </summary>
        private static ENRTLData.ENRTLDatabaseRoot LoadDatabase(ElectrolyteNRTLPropertyPackage pp)
        {
            // 如果启用了自定义 JSON，直接用
            if (pp.UseCustomParameters && !string.IsNullOrWhiteSpace(pp.CustomParametersJson))
                return Deserialize(pp.CustomParametersJson);

            // 否则从标准文件加载
            string dir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) ?? "";
            string[] candidates = {
                Path.Combine(dir, "enrtl_parameters.json"),
                Path.Combine(dir, "eNRTL", "enrtl_parameters.json")
            };
            // Order decides precedence: a file directly beside the assembly beats one in the eNRTL
            // subfolder.
            foreach (string c in candidates)
                if (File.Exists(c)) return Deserialize(File.ReadAllText(c));

            return new ENRTLData.ENRTLDatabaseRoot();
        }

        /// <summary>
        /// One settings object serves both reading and writing: $-prefixed metadata gets no special
        /// handling, null members are skipped, and output is indented.
        /// </summary>
        private static readonly JsonSerializerSettings _json = new JsonSerializerSettings
        {
            MetadataPropertyHandling = MetadataPropertyHandling.Ignore,
            NullValueHandling        = NullValueHandling.Ignore,
            Formatting               = Formatting.Indented
        };

        /// <summary>
        /// JSON whose content is the literal null yields an empty root instead of null, while
        /// malformed text throws.
        /// </summary>
        private static ENRTLData.ENRTLDatabaseRoot Deserialize(string json)
            => JsonConvert.DeserializeObject<ENRTLData.ENRTLDatabaseRoot>(json, _json)
               ?? new ENRTLData.ENRTLDatabaseRoot();

        private static string Serialize(ENRTLData.ENRTLDatabaseRoot db)
            => JsonConvert.SerializeObject(db, _json);

        // ================================================================ //
        //  水-电解质 二元参数
        // ================================================================ //

        /// <summary>设置或添加水-电解质二元 tau 参数</summary>
        public ENRTLParameterEditor SetWaterPair(
            string salt,
            double tauWCa, double tauCaW,
            string cation = null, string anion = null,
            string chargeType = null,
            double alpha = 0.2, double molalityMax = 6.0,
            string notes = null)
        {
            // Only this setter rejects a blank salt; the other methods pass names through
            // unchecked.
            if (string.IsNullOrWhiteSpace(salt)) throw new ArgumentException("Salt name is required.", nameof(salt));
            // A match on either Salt or Id updates the existing record, so passing an Id edits the
            // record it names.
            var p = FindWaterPair(salt);
            if (p == null)
            {
                // The Id is the lower-cased name with spaces turned into underscores, e.g. "Na Cl"
                // becomes "na_cl".
                p = new ENRTLData.WaterElectrolytePair { Salt = salt, Id = salt.ToLowerInvariant().Replace(" ", "_") };
                _db.WaterElectrolytePairs.Add(p);
            }
            // Tau, alpha and molality limit are always overwritten, so an update that leaves the
            // defaults resets alpha to 0.2 and the limit to 6.0, whereas the optional strings
            // change only when non-null.
            p.TauWaterCa = tauWCa; p.TauCaWater = tauCaW;
            p.Alpha = alpha; p.MolalityMax = molalityMax;
            if (cation != null) p.Cation = cation;
            if (anion != null) p.Anion = anion;
            if (chargeType != null) p.ChargeType = chargeType;
            if (notes != null) p.Notes = notes;
            return this;
        }

        /// <summary>删除水-盐对</summary>
        public ENRTLParameterEditor RemoveWaterPair(string salt)
        {
            // Also drops temperature entries for the salt, but those match on Salt alone, not Id.
            _db.WaterElectrolytePairs.RemoveAll(p => CI(p.Salt, salt) || CI(p.Id, salt));
            _db.TemperatureDependence?.Pairs?.RemoveAll(p => CI(p.Salt, salt));
            return this;
        }

        /// <summary>获取水-盐参数（不存在则抛出 KeyNotFoundException）</summary>
        public ENRTLData.WaterElectrolytePair GetWaterPair(string salt)
            => FindWaterPair(salt) ?? throw new KeyNotFoundException($"Salt '{salt}' not found in the eNRTL database.");

        /// <summary>判断盐是否已存在于数据库中</summary>
        public bool HasWaterPair(string salt) => FindWaterPair(salt) != null;

        /// <summary>所有水-盐对（只读视图）</summary>
        public System.Collections.Generic.IReadOnlyList<ENRTLData.WaterElectrolytePair> WaterPairs
            => _db.WaterElectrolytePairs;

        // ================================================================ //
        //  温度依赖参数（水-电解质）
        // ================================================================ //

        /// <summary>设置或添加水-盐温度依赖系数</summary>
        public ENRTLParameterEditor SetTemperatureDependence(
            string salt,
            double dg_wca, double dh_wca, double dcp_wca,
            double dg_caw, double dh_caw, double dcp_caw,
            double Tmin = 273.15, double Tmax = 473.15,
            string classification = null)
        {
            // The section is created on demand because loaded JSON may leave it out.
            if (_db.TemperatureDependence == null)
                _db.TemperatureDependence = new ENRTLData.TemperatureDependenceSection();
            // Temperature entries are keyed by Salt only, unlike water pairs, which also match Id.
            var p = _db.TemperatureDependence.Pairs.Find(x => CI(x.Salt, salt));
            if (p == null)
            {
                p = new ENRTLData.TemperaturePair { Salt = salt };
                _db.TemperatureDependence.Pairs.Add(p);
            }
            p.Dg_WCa = dg_wca; p.Dh_WCa = dh_wca; p.Dcp_WCa = dcp_wca;
            p.Dg_CaW = dg_caw; p.Dh_CaW = dh_caw; p.Dcp_CaW = dcp_caw;
            // The range is replaced by a fresh two-element list [Tmin, Tmax], with no ordering
            // check between the two.
            p.TRange = new System.Collections.Generic.List<double> { Tmin, Tmax };
            if (classification != null) p.Classification = classification;
            return this;
        }

        /// <summary>移除盐的温度依赖参数</summary>
        public ENRTLParameterEditor RemoveTemperatureDependence(string salt)
        {
            _db.TemperatureDependence?.Pairs?.RemoveAll(p => CI(p.Salt, salt));
            return this;
        }

        /// <summary>判断盐是否有温度依赖参数</summary>
        public bool HasTemperatureDependence(string salt)
            => _db.TemperatureDependence?.Pairs?.Exists(p => CI(p.Salt, salt)) == true;

        // ================================================================ //
        //  电解质-电解质二元参数
        // ================================================================ //

        /// <summary>设置或添加电解质-电解质 tau 参数</summary>
        public ENRTLParameterEditor SetElectrolytePair(
            string salt1, string salt2,
            double tau12, double tau21,
            string system = null)
        {
            // Created on demand since this list may be absent after deserialization.
            if (_db.ElectrolyteElectrolytePairs == null)
                _db.ElectrolyteElectrolytePairs = new System.Collections.Generic.List<ENRTLData.ElectrolyteElectrolytePair>();
            // The lookup ignores order, so setting ("NACL","KCL",1,2) on a stored ("KCL","NACL")
            // entry writes Tau12=1 against the stored Salt1, KCL.
            var p = FindElectrolytePair(salt1, salt2);
            if (p == null)
            {
                p = new ENRTLData.ElectrolyteElectrolytePair { Salt1 = salt1, Salt2 = salt2 };
                _db.ElectrolyteElectrolytePairs.Add(p);
            }
            p.Tau12 = tau12; p.Tau21 = tau21;
            if (system != null) p.System = system;
            return this;
        }

        /// <summary>删除电解质-电解质对（顺序无关）</summary>
        public ENRTLParameterEditor RemoveElectrolytePair(string salt1, string salt2)
        {
            // Removes every entry in either orientation, including duplicates.
            _db.ElectrolyteElectrolytePairs?.RemoveAll(p =>
                (CI(p.Salt1, salt1) && CI(p.Salt2, salt2)) ||
                (CI(p.Salt1, salt2) && CI(p.Salt2, salt1)));
            return this;
        }

        /// <summary>判断电解质对是否存在</summary>
        public bool HasElectrolytePair(string salt1, string salt2)
            => FindElectrolytePair(salt1, salt2) != null;

        // ================================================================ //
        //  模型参数（PropertyPackage 属性代理）
        // ================================================================ //

        /// <summary>设置模型参数 α（典型值 0.2）</summary>
        public ENRTLParameterEditor SetAlpha(double alpha) { _pp.ModelAlpha = alpha; return this; }

        /// <summary>设置 Pitzer-Debye-Hückel 介电常数 ε（298.15 K 水约 78.5）</summary>
        public ENRTLParameterEditor SetDielectricConstant(double value) { _pp.ModelDielectricConstant = value; return this; }

        /// <summary>设置溶剂密度 ρ（kg/m³，298.15 K 水 = 997.0）</summary>
        public ENRTLParameterEditor SetSolventDensity(double rho) { _pp.ModelSolventDensity = rho; return this; }

        /// <summary>设置 Debye-Hückel 最近接近参数 ρ（典型值 14.9）</summary>
        public ENRTLParameterEditor SetClosestApproach(double rho) { _pp.ModelDHClosestApproach = rho; return this; }

        // ================================================================ //
        //  载入 / 保存
        // ================================================================ //

        /// <summary>将编辑器当前状态写入 PropertyPackage 的 CustomParametersJson。
        /// PropertyPackage 优先使用此参数。</summary>
        public void Apply()
        {
            // Serializes the whole working copy and then enables it; edits made afterwards need
            // another Apply.
            _pp.CustomParametersJson = Serialize(_db);
            _pp.UseCustomParameters  = true;
        }

        /// <summary>重置为 WELNOLIO 内置标准参数。</summary>
        public ENRTLParameterEditor Reset()
        {
            // Clearing the flag and JSON before reloading makes LoadDatabase skip the custom
            // branch and read the standard file.
            _pp.CustomParametersJson = "";
            _pp.UseCustomParameters  = false;
            _db = LoadDatabase(_pp);
            return this;
        }

        /// <summary>获取当前编辑器中的 JSON 字符串（可直接传给 PropertyPackage）。</summary>
        public string ToJson() => Serialize(_db);

        /// <summary>从 JSON 字符串载入到编辑器（不自动 Apply）。</summary>
        public ENRTLParameterEditor LoadJson(string json)
        {
            // Replaces the working copy outright, discarding unapplied edits, and leaves the
            // package untouched until Apply.
            _db = Deserialize(json);
            return this;
        }

        /// <summary>从文件载入到编辑器。</summary>
        public ENRTLParameterEditor LoadFile(string path)
            => LoadJson(File.ReadAllText(path));

        /// <summary>将当前参数数据库保存到 JSON 文件（仅文件，不会影响 PropertyPackage）。</summary>
        public ENRTLParameterEditor SaveToFile(string path)
        {
            // Overwrites any existing file at the path.
            File.WriteAllText(path, ToJson());
            return this;
        }

        // ================================================================ //
        //  内部查找工具
        // ================================================================ //

        private ENRTLData.WaterElectrolytePair FindWaterPair(string salt)
            => _db.WaterElectrolytePairs.Find(p => CI(p.Salt, salt) || CI(p.Id, salt));

        /// <summary>
        /// Yields null when the list is absent, which callers treat as not found.
        /// </summary>
        private ENRTLData.ElectrolyteElectrolytePair FindElectrolytePair(string s1, string s2)
            => _db.ElectrolyteElectrolytePairs?.Find(p =>
               (CI(p.Salt1, s1) && CI(p.Salt2, s2)) || (CI(p.Salt1, s2) && CI(p.Salt2, s1)));

        /// <summary>
        /// Ordinal, case-insensitive comparison, under which two nulls compare equal.
        /// </summary>
        private static bool CI(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    }
}
