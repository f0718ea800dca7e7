/*
 * Lists reaction suggestions for a flowsheet in a checkable tree grouped by category, shows the
 * selected suggestion's details as text, and adds the checked ones to a reaction set. SetFlowsheet
 * must be called before anything appears: it stores the flowsheet, rebuilds the tree from
 * ReactionSuggester.SuggestAll, skipping reactions whose stoichiometric signature matches one
 * already in the flowsheet, then fills the set combo. Tree node Tags carry the state: top-level
 * nodes hold a SuggestionCategory and their children hold a SuggestedReaction, which
 * GetCheckedSuggestions, the check handler and the details pane all rely on. After an add, both
 * the tree and the combo are rebuilt, so the added reactions drop out of the list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.BaseClasses;
using WELNOLIO.Extensions.ReactionFinder.Logic;

namespace ReactionFinder.Forms
{
    public class ReactionFinderControl : UserControl
    {
        /// <summary>
        /// Null until SetFlowsheet is called; while null, a refresh yields an empty tree and the
        /// add actions return early.
        /// </summary>
        private IFlowsheet _flowsheet;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ToolStripButton btnRefresh;
        private System.Windows.Forms.ToolStripButton btnCheckAll;
        private System.Windows.Forms.ToolStripButton btnUncheckAll;
        private System.Windows.Forms.ToolStripSeparator sep1;
        private System.Windows.Forms.ToolStripLabel lblSetLabel;
        private System.Windows.Forms.ToolStripComboBox cmbReactionSet;
        private System.Windows.Forms.ToolStripButton btnAdd;
        private System.Windows.Forms.TreeView tree;
        private System.Windows.Forms.SplitContainer split;
        public System.Windows.Forms.ToolStrip toolStrip;
        public System.Windows.Forms.TextBox txtDetails;
        /// <summary>
        /// Holds the full result of the last SuggestAll, including suggestions hidden because they
        /// already exist in the flowsheet.
        /// </summary>
        private List<SuggestedReaction> _suggestions = new List<SuggestedReaction>();

        public ReactionFinderControl()
        {
            InitializeComponent();
            tree.AfterCheck += Tree_AfterCheck;
            tree.AfterSelect += Tree_AfterSelect;
            // Passing null puts the placeholder prompt into the details box before anything is
            // selected.
            ShowDetails(null);
        }

        /// <summary>
        /// Rebuilds the suggestions first, then the set list; both read the flowsheet stored here.
        /// </summary>
        public void SetFlowsheet(IFlowsheet flowsheet)
        {
            _flowsheet = flowsheet;
            RefreshSuggestions();
            RefreshReactionSetsCombo();
        }

        public IFlowsheet Flowsheet { get { return _flowsheet; } }

        /// <summary>
        /// Walks exactly two levels, categories and their children. Category nodes are never
        /// returned because their Tag is a SuggestionCategory, and the result follows tree order:
        /// enum order, then suggestion order.
        /// </summary>
        public IReadOnlyList<SuggestedReaction> GetCheckedSuggestions()
        {
            var result = new List<SuggestedReaction>();
            foreach (TreeNode categoryNode in tree.Nodes)
            {
                foreach (TreeNode child in categoryNode.Nodes)
                {
                    if (child.Checked && child.Tag is SuggestedReaction sr)
                        result.Add(sr);
                }
            }
            return result;
        }

        public void RefreshSuggestions()
        {
            // Redraw is suspended during the rebuild; clearing the nodes discards all check
            // states, so every rebuilt node starts unchecked.
            tree.BeginUpdate();
            tree.Nodes.Clear();

            _suggestions = _flowsheet == null ? new List<SuggestedReaction>() : ReactionSuggester.SuggestAll(_flowsheet);

            // Categories appear in enum declaration order, and one whose suggestions are all
            // filtered out is never added to the tree.
            foreach (SuggestionCategory cat in Enum.GetValues(typeof(SuggestionCategory)))
            {
                var catNode = new TreeNode(CategoryLabel(cat)) { Tag = cat };
                foreach (var s in _suggestions.Where(x => x.Category == cat))
                {
                    if (AlreadyInFlowsheet(s)) continue;
                    var node = new TreeNode(TypePrefix(s) + s.ToString())
                    {
                        Tag = s
                    };
                    catNode.Nodes.Add(node);
                }
                if (catNode.Nodes.Count > 0) tree.Nodes.Add(catNode);
            }

            tree.ExpandAll();
            tree.EndUpdate();
            UpdateStatus();
        }

        /// <summary>
        /// Matches by the string ReactionFactory.Signature builds from each component's
        /// stoichiometric coefficient, so a suggestion counts as present when an existing reaction
        /// has an equal signature, whatever its ID or name. It returns false when the flowsheet or
        /// its Reactions is null. Existing signatures are recomputed for every suggestion.
        /// </summary>
        public bool AlreadyInFlowsheet(SuggestedReaction s)
        {
            if (_flowsheet?.Reactions == null) return false;
            var sig = ReactionFactory.Signature(s.Reaction.Components.ToDictionary(kv => kv.Key, kv => kv.Value.StoichCoeff));
            foreach (var kv in _flowsheet.Reactions.Values)
            {
                var ssig = ReactionFactory.Signature(kv.Components.ToDictionary(x => x.Key, x => x.Value.StoichCoeff));
                if (string.Equals(ssig, sig, StringComparison.Ordinal)) return true;
            }
            return false;
        }

        /// <summary>
        /// Existing sets are wrapped in ReactionSetItem, and a plain string entry is always
        /// appended last. Because of that entry the count is never zero, so index 0 is selected:
        /// the first existing set if there is one, otherwise the create-new entry.
        /// </summary>
        public void RefreshReactionSetsCombo()
        {
            cmbReactionSet.Items.Clear();
            if (_flowsheet?.ReactionSets != null)
            {
                foreach (var rs in _flowsheet.ReactionSets.Values)
                    cmbReactionSet.Items.Add(new ReactionSetItem(rs));
            }
            cmbReactionSet.Items.Add("<Create new set: Auto-Suggested>");
            if (cmbReactionSet.Items.Count > 0) cmbReactionSet.SelectedIndex = 0;
        }

        /// <summary>
        /// Returns an empty string for a missing reaction; unlisted types fall back to their enum
        /// name in brackets.
        /// </summary>
        private static string TypePrefix(SuggestedReaction s)
        {
            if (s?.Reaction == null) return string.Empty;
            switch (s.Reaction.ReactionType)
            {
                case WELNOLIO.Interfaces.Enums.ReactionType.Equilibrium: return "[EQ]  ";
                case WELNOLIO.Interfaces.Enums.ReactionType.Kinetic: return "[KIN] ";
                case WELNOLIO.Interfaces.Enums.ReactionType.Heterogeneous_Catalytic: return "[CAT] ";
                case WELNOLIO.Interfaces.Enums.ReactionType.Conversion: return "[CONV] ";
                default: return "[" + s.Reaction.ReactionType.ToString() + "] ";
            }
        }

        /// <summary>
        /// Unlisted categories fall back to the enum name.
        /// </summary>
        private static string CategoryLabel(SuggestionCategory cat)
        {
            switch (cat)
            {
                case SuggestionCategory.Combustion: return "Combustion";
                case SuggestionCategory.Kinetic: return "Kinetic (Arrhenius)";
                case SuggestionCategory.Catalytic: return "Heterogeneous Catalytic (LHHW)";
                case SuggestionCategory.AcidBase: return "Acid / Base Equilibria";
                case SuggestionCategory.Precipitation: return "Precipitation / Solubility";
                case SuggestionCategory.Library: return "Built-in Reaction Library";
                default: return cat.ToString();
            }
        }

        private void Tree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Category nodes carry a SuggestionCategory tag, so the cast yields null and the
            // placeholder text is shown.
            var s = e.Node?.Tag as SuggestedReaction;
            ShowDetails(s);
        }

        private void ShowDetails(SuggestedReaction s)
        {
            if (s == null || s.Reaction == null)
            {
                txtDetails.Text = "Select a reaction on the left to see its details.";
                return;
            }
            var r = s.Reaction;
            // Invariant culture keeps a '.' decimal point whatever the user's locale; the
            // monospaced details font makes the padded columns line up.
            var ci = System.Globalization.CultureInfo.InvariantCulture;
            var sb = new StringBuilder();

            sb.AppendLine("Category: " + CategoryLabel(s.Category));
            sb.AppendLine("Type:     " + r.ReactionType.ToString());
            sb.AppendLine("Phase:    " + r.ReactionPhase.ToString());
            if (!string.IsNullOrEmpty(r.BaseReactant)) sb.AppendLine("Base:     " + r.BaseReactant);
            sb.AppendLine();

            sb.AppendLine("Equation:");
            // When the reaction has no stored equation, one is built from its components.
            sb.AppendLine("  " + (string.IsNullOrEmpty(r.Equation) ? ReactionFactory.BuildEquationString(r) : r.Equation));
            sb.AppendLine();

            sb.AppendLine("Stoichiometry:");
            foreach (var kv in r.Components)
            {
                // The sign of the coefficient picks the role: negative is a reactant, positive a
                // product, zero inert. All three words are padded to one width.
                string dir = kv.Value.StoichCoeff < 0 ? "reactant" :
                             kv.Value.StoichCoeff > 0 ? "product " : "inert   ";
                // Key is left-aligned in 16 characters and the coefficient right-aligned in 7 with
                // up to three decimals, so -2 prints as "     -2" and 0.5 as "    0.5".
                sb.AppendFormat(ci, "  [{0}] {1,-16} coef={2,7:0.###}  fwd-order={3,5:0.###}  rev-order={4,5:0.###}{5}",
                    dir, kv.Key, kv.Value.StoichCoeff, kv.Value.DirectOrder, kv.Value.ReverseOrder,
                    kv.Value.IsBaseReactant ? "  *base*" : "");
                sb.AppendLine();
            }
            sb.AppendLine();

            // Both bounds at zero are treated as unset, and no range line is printed.
            if (r.Tmin != 0.0 || r.Tmax != 0.0)
                sb.AppendLine(string.Format(ci, "Valid T range: {0:0.#} - {1:0.#} K", r.Tmin, r.Tmax));

            switch (r.ReactionType)
            {
                case WELNOLIO.Interfaces.Enums.ReactionType.Kinetic:
                    sb.AppendLine();
                    sb.AppendLine("Kinetic parameters (Arrhenius):");
                    // Activation energy is shown divided by 1000 under a kJ/mol label, so 83140
                    // prints as 83.14.
                    sb.AppendLine(string.Format(ci, "  Forward : A = {0:0.###E+0}   E = {1:0.##} kJ/mol", r.A_Forward, r.E_Forward / 1000.0));
                    // The reverse line appears only for a positive reverse pre-exponential factor.
                    if (r.A_Reverse > 0) sb.AppendLine(string.Format(ci, "  Reverse : A = {0:0.###E+0}   E = {1:0.##} kJ/mol", r.A_Reverse, r.E_Reverse / 1000.0));
                    sb.AppendLine("  Conc unit: " + r.ConcUnit);
                    sb.AppendLine("  Rate unit: " + r.VelUnit);
                    break;
                case WELNOLIO.Interfaces.Enums.ReactionType.Heterogeneous_Catalytic:
                    sb.AppendLine();
                    sb.AppendLine("Rate law (LHHW form):");
                    sb.AppendLine("  Numerator:");
                    sb.AppendLine("    " + r.RateEquationNumerator);
                    sb.AppendLine("  Denominator:");
                    sb.AppendLine("    " + r.RateEquationDenominator);
                    sb.AppendLine("  Conc unit: " + r.ConcUnit);
                    sb.AppendLine("  Rate unit: " + r.VelUnit);
                    sb.AppendLine();
                    sb.AppendLine("  Variables: T (K), R1..Rn = reactants,");
                    sb.AppendLine("             P1..Pm = products (template order).");
                    break;
                case WELNOLIO.Interfaces.Enums.ReactionType.Equilibrium:
                    sb.AppendLine();
                    sb.AppendLine("Equilibrium constant source: " + r.KExprType.ToString());
                    if (!string.IsNullOrEmpty(r.Expression))
                    {
                        sb.AppendLine("Expression:");
                        sb.AppendLine("  " + r.Expression);
                    }
                    break;
                case WELNOLIO.Interfaces.Enums.ReactionType.Conversion:
                    sb.AppendLine();
                    // A null expression is displayed as 100.
                    sb.AppendLine("Conversion expression (%): " + (r.Expression ?? "100"));
                    break;
            }
            if (!string.IsNullOrEmpty(r.Description))
            {
                sb.AppendLine();
                sb.AppendLine("Description:");
                sb.AppendLine("  " + r.Description);
            }

            txtDetails.Text = sb.ToString();
            // Moves the caret to the start with nothing selected, so the box shows the top of the
            // text.
            txtDetails.SelectionStart = 0;
            txtDetails.SelectionLength = 0;
        }

        private void Tree_AfterCheck(object sender, TreeViewEventArgs e)
        {
            // Checks made from code, including the child updates below and the Check All buttons,
            // arrive with Action Unknown and are ignored here. This stops the cascade from
            // re-entering itself, so only a user click on a category node checks or clears its
            // children.
            if (e.Action == TreeViewAction.Unknown) return;
            if (e.Node.Tag is SuggestionCategory)
            {
                foreach (TreeNode child in e.Node.Nodes) child.Checked = e.Node.Checked;
            }
            UpdateStatus();
        }

        private void UpdateStatus()
        {
            int suggested = _suggestions.Count;
            // Counts only the child nodes in the tree, so suggestions hidden as already present
            // are excluded from the shown count.
            int shown = tree.Nodes.Cast<TreeNode>().Sum(n => n.Nodes.Count);
            int checkedCount = GetCheckedSuggestions().Count;
        }

        private void btnRefresh_Click(object sender, EventArgs e)
        {
            RefreshSuggestions();
            RefreshReactionSetsCombo();
        }

        private void btnCheckAll_Click(object sender, EventArgs e)
        {
            // Category and child nodes are both set explicitly, because programmatic checks do not
            // cascade through Tree_AfterCheck.
            foreach (TreeNode catNode in tree.Nodes)
            {
                catNode.Checked = true;
                foreach (TreeNode child in catNode.Nodes) child.Checked = true;
            }
            UpdateStatus();
        }

        private void btnUncheckAll_Click(object sender, EventArgs e)
        {
            foreach (TreeNode catNode in tree.Nodes)
            {
                catNode.Checked = false;
                foreach (TreeNode child in catNode.Nodes) child.Checked = false;
            }
            UpdateStatus();
        }

        /// <summary>
        /// Same insertion as the Add button, but it targets the flowsheet's first reaction set
        /// instead of the combo selection. It returns silently when there is no flowsheet, nothing
        /// is checked or no set exists, and it does not rebuild the tree.
        /// </summary>
        public void AddSelectedToDefaultSet()
        {
            if (_flowsheet == null) return;
            var checkedSuggestions = GetCheckedSuggestions();
            if (checkedSuggestions.Count == 0) return;
            var rs = _flowsheet.ReactionSets.Values.FirstOrDefault();
            if (rs == null) return;
            int added = 0;
            foreach (var sug in checkedSuggestions)
            {
                // Only concrete Reaction instances can be inserted; any other implementation is
                // skipped.
                var r = sug.Reaction as WELNOLIO.Thermodynamics.BaseClasses.Reaction;
                if (r == null) continue;
                // A reaction whose ID is already present is left as it is, not replaced, so adding
                // it again changes nothing.
                if (!_flowsheet.Reactions.ContainsKey(r.ID)) _flowsheet.Reactions.Add(r.ID, r);
                if (!rs.Reactions.ContainsKey(r.ID))
                    rs.Reactions.Add(r.ID, new WELNOLIO.Thermodynamics.BaseClasses.ReactionSetBase(r.ID, 0, true));
                added++;
            }
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            if (_flowsheet == null) return;
            var checkedSuggestions = GetCheckedSuggestions();
            // Unlike AddSelectedToDefaultSet, an empty selection is reported to the user.
            if (checkedSuggestions.Count == 0)
            {
                MessageBox.Show(this, "No reactions selected.", "Reaction Finder", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            // May create and register a new set when the create-new entry is selected.
            var targetSet = ResolveTargetSet();
            if (targetSet == null) return;

            int added = 0;
            foreach (var sug in checkedSuggestions)
            {
                var r = sug.Reaction as WELNOLIO.Thermodynamics.BaseClasses.Reaction;
                if (r == null) continue;
                if (!_flowsheet.Reactions.ContainsKey(r.ID)) _flowsheet.Reactions.Add(r.ID, r);
                if (!targetSet.Reactions.ContainsKey(r.ID))
                    targetSet.Reactions.Add(r.ID, new WELNOLIO.Thermodynamics.BaseClasses.ReactionSetBase(r.ID, 0, true));
                // Counts every concrete reaction processed, including ones already in the set, so
                // the message can report more than were newly inserted.
                added++;
            }

            MessageBox.Show(this, string.Format("Added {0} reaction(s) to set '{1}'.", added, targetSet.Name), "Reaction Finder",
                MessageBoxButtons.OK, MessageBoxIcon.Information);
            // Added reactions now match AlreadyInFlowsheet and drop out of the tree. The combo
            // rebuild picks up a newly created set and resets the selection to the first item.
            RefreshSuggestions();
            RefreshReactionSetsCombo();
        }

        /// <summary>
        /// Any selection other than a ReactionSetItem (the create-new string, or nothing) creates a
        /// set with a fresh GUID ID and registers it with the flowsheet. Repeated use therefore
        /// makes several sets all named "Auto-Suggested", told apart only by ID.
        /// </summary>
        private IReactionSet ResolveTargetSet()
        {
            var selected = cmbReactionSet.SelectedItem as ReactionSetItem;
            if (selected != null) return selected.Set;

            // Create a new set
            var newSet = new WELNOLIO.Thermodynamics.BaseClasses.ReactionSet();
            newSet.ID = Guid.NewGuid().ToString();
            newSet.Name = "Auto-Suggested";
            newSet.Description = "Created by Reaction Finder extension";
            _flowsheet.AddReactionSet(newSet);
            return newSet;
        }

        /// <summary>
        /// Lets the combo display a set by Name, or by ID when the name is empty, while keeping the
        /// set itself for ResolveTargetSet.
        /// </summary>
        private class ReactionSetItem
        {
            public IReactionSet Set { get; }
            public ReactionSetItem(IReactionSet s) { Set = s; }
            public override string ToString() { return !string.IsNullOrEmpty(Set.Name) ? Set.Name : Set.ID; }
        }

        protected override void Dispose(bool disposing)
        {
            // The designer component container is disposed only on an explicit dispose, not during
            // finalization.
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.toolStrip = new System.Windows.Forms.ToolStrip();
            this.btnRefresh = new System.Windows.Forms.ToolStripButton();
            this.btnCheckAll = new System.Windows.Forms.ToolStripButton();
            this.btnUncheckAll = new System.Windows.Forms.ToolStripButton();
            this.sep1 = new System.Windows.Forms.ToolStripSeparator();
            this.lblSetLabel = new System.Windows.Forms.ToolStripLabel();
            this.cmbReactionSet = new System.Windows.Forms.ToolStripComboBox();
            this.btnAdd = new System.Windows.Forms.ToolStripButton();
            this.tree = new System.Windows.Forms.TreeView();
            this.split = new System.Windows.Forms.SplitContainer();
            this.txtDetails = new System.Windows.Forms.TextBox();
            this.toolStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.split)).BeginInit();
            this.split.Panel1.SuspendLayout();
            this.split.Panel2.SuspendLayout();
            this.split.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip
            // 
            this.toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnRefresh, this.btnCheckAll, this.btnUncheckAll, this.sep1, this.lblSetLabel, this.cmbReactionSet, this.btnAdd});
            this.toolStrip.Location = new System.Drawing.Point(0, 0);
            this.toolStrip.Name = "toolStrip";
            this.toolStrip.Size = new System.Drawing.Size(720, 25);
            this.toolStrip.TabIndex = 0;
            // 
            // btnRefresh
            // 
            this.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Size = new System.Drawing.Size(50, 22);
            this.btnRefresh.Text = "Refresh";
            this.btnRefresh.ToolTipText = "Rescan flowsheet compounds and rebuild the list.";
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // btnCheckAll
            // 
            this.btnCheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnCheckAll.Name = "btnCheckAll";
            this.btnCheckAll.Size = new System.Drawing.Size(61, 22);
            this.btnCheckAll.Text = "Check All";
            this.btnCheckAll.Click += new System.EventHandler(this.btnCheckAll_Click);
            // 
            // btnUncheckAll
            // 
            this.btnUncheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnUncheckAll.Name = "btnUncheckAll";
            this.btnUncheckAll.Size = new System.Drawing.Size(74, 22);
            this.btnUncheckAll.Text = "Uncheck All";
            this.btnUncheckAll.Click += new System.EventHandler(this.btnUncheckAll_Click);
            // 
            // sep1
            // 
            this.sep1.Name = "sep1";
            this.sep1.Size = new System.Drawing.Size(6, 25);
            // 
            // lblSetLabel
            // 
            this.lblSetLabel.Name = "lblSetLabel";
            this.lblSetLabel.Size = new System.Drawing.Size(75, 22);
            this.lblSetLabel.Text = "Reaction Set:";
            // 
            // cmbReactionSet
            // 
            this.cmbReactionSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbReactionSet.Name = "cmbReactionSet";
            this.cmbReactionSet.Size = new System.Drawing.Size(220, 25);
            // 
            // btnAdd
            // 
            this.btnAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(113, 22);
            this.btnAdd.Text = "Add Selected to Set";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // tree
            // 
            this.tree.CheckBoxes = true;
            this.tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tree.HideSelection = false;
            this.tree.Location = new System.Drawing.Point(0, 0);
            this.tree.Name = "tree";
            this.tree.Size = new System.Drawing.Size(430, 417);
            this.tree.TabIndex = 0;
            // 
            // split
            // 
            this.split.Dock = System.Windows.Forms.DockStyle.Fill;
            this.split.Location = new System.Drawing.Point(0, 25);
            this.split.Name = "split";
            this.split.Panel1.Controls.Add(this.tree);
            this.split.Panel2.Controls.Add(this.txtDetails);
            this.split.Panel2.Padding = new System.Windows.Forms.Padding(6);
            this.split.Size = new System.Drawing.Size(720, 417);
            this.split.SplitterDistance = 430;
            this.split.SplitterWidth = 5;
            this.split.TabIndex = 1;
            // 
            // txtDetails
            // 
            this.txtDetails.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtDetails.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtDetails.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDetails.Font = new System.Drawing.Font("Consolas", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDetails.Location = new System.Drawing.Point(6, 6);
            this.txtDetails.Multiline = true;
            this.txtDetails.Name = "txtDetails";
            this.txtDetails.ReadOnly = true;
            this.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtDetails.Size = new System.Drawing.Size(273, 405);
            this.txtDetails.TabIndex = 1;
            // 
            // ReactionFinderControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.split);
            this.Controls.Add(this.toolStrip);
            this.Name = "ReactionFinderControl";
            this.Size = new System.Drawing.Size(720, 442);
            this.toolStrip.ResumeLayout(false);
            this.toolStrip.PerformLayout();
            this.split.Panel1.ResumeLayout(false);
            this.split.Panel2.ResumeLayout(false);
            this.split.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.split)).EndInit();
            this.split.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
