/*
 * Shows the grinders of an OptionsGrindersVM as a flat, sorted tree list beside a GrinderV editor
 * bound to the selected item. Assigning ViewModel rebuilds the list. The Add, Copy and Remove
 * buttons call the view model first and then mirror the result in the tree. Tree selection and
 * label edits are written back to the view model, and nodes are named by the grinder's model Key
 * so they can be found and removed by key.
 */
using System;
using System.Windows.Forms;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms
{
    public partial class OptionsGrindersV : UserControl
    {
        private OptionsGrindersVM _viewModel;

        public OptionsGrindersV()
        {
            InitializeComponent();
            btnAdd.Text = Strings.Add;
            btnCopy.Text = Strings.Copy;
            btnRemove.Text = Strings.Delete;

            tvGrinders.KeyDown += TvGrinders_KeyDown;
        }

        private void TvGrinders_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // F2 starts in-place renaming; the new text arrives in tvGrinders_AfterLabelEdit.
            if(e.KeyCode == Keys.F2) 
            {
                tvGrinders.SelectedNode?.BeginEdit();
            }
        }

        public OptionsGrindersVM ViewModel
        {
            get => _viewModel;
            set
            {
                _viewModel = value;
                UpdateView();
            }
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            ViewModel.Add();
            AddGrinderToUi(ViewModel.SelectedItem);
            // Both calls are queued to run after this handler returns, in order. The list is
            // sorted first, then the new node, already selected by AddGrinderToUi, enters label
            // editing.
            tvGrinders.BeginInvoke(new Action(SortTree));
            tvGrinders.BeginInvoke(new Action(EditSelectedTreeNode));
        }

        private void btnCopy_Click(object sender, EventArgs e)
        {
            ViewModel.Copy();
            AddGrinderToUi(ViewModel.SelectedItem);
            tvGrinders.BeginInvoke(new Action(SortTree));
            tvGrinders.BeginInvoke(new Action(EditSelectedTreeNode));
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            // Captured first because Remove leaves SelectedItem null. That null also clears the
            // editor and disables Copy and Remove below.
            var oldSelected = ViewModel.SelectedItem;
            ViewModel.Remove();
            tvGrinders.Nodes.RemoveByKey(oldSelected.Model.Key);
            ucGrinderV.DataSource = ViewModel.SelectedItem;
            UpdateControlStates();
        }

        private void UpdateControlStates()
        {
            if(ViewModel.SelectedItem == null) 
            {
                btnCopy.Enabled = false;
                btnRemove.Enabled = false;
                return;
            }
            btnCopy.Enabled = true;
            btnRemove.Enabled = true;
        }

        private void tvGrinders_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (tvGrinders.SelectedNode == null)
            {
                ViewModel.SelectedItem = null;
            }
            else
            {
                // as yields null for a node whose Tag is not a GrinderVM, which then behaves like
                // no selection.
                var selectedVm = tvGrinders.SelectedNode.Tag as GrinderVM;
                ViewModel.SelectedItem = selectedVm;
            }
            ucGrinderV.DataSource = ViewModel.SelectedItem;
            UpdateControlStates();
        }
        private void UpdateView()
        {
            if (ViewModel == null)
            {
                return;
            }

            tvGrinders.Nodes.Clear();
            foreach(var item in ViewModel.ViewModels) 
            {
                AddGrinderToUi(item);
            }
            tvGrinders.Sort();
            if (ViewModel.SelectedItem != null)
            {
                // Finds the node by the Key that AddGrinderToUi stored as its Name.
                tvGrinders.SelectedNode = tvGrinders.Nodes[ViewModel.SelectedItem.Model.Key];
            }
        }

        private void AddGrinderToUi(GrinderVM source)
        {
            var node = new TreeNode(source.Name);
            node.Name = source.Model.Key;
            node.Tag = source;
            tvGrinders.Nodes.Add(node);
            if(source == ViewModel.SelectedItem)
            {
                tvGrinders.SelectedNode = node;
            }
        }

        private void tvGrinders_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            // Label is null when editing ends without a change, and empty text is ignored, so in
            // both cases the view model name is left alone. Sorting is deferred until the edit has
            // finished.
            if(e.Label?.Length > 0)
            {
                ViewModel.SelectedItem.Name = e.Label;
                tvGrinders.BeginInvoke(new Action(SortTree));
            }
        }

        private void EditSelectedTreeNode()
        {
            tvGrinders.SelectedNode.BeginEdit();
        }

        private void SortTree()
        {
            // Keeps the same node selected across the re-sort, so the editor keeps showing the
            // same grinder.
            var oldSelected = tvGrinders.SelectedNode;
            tvGrinders.Sort();
            tvGrinders.SelectedNode = oldSelected;
        }
    }
}
