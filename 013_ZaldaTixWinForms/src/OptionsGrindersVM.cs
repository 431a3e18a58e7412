/*
 * Holds the editable list of grinders behind the options page, plus the current selection. The
 * list-taking constructor wraps new Grinder objects built with each source's Key and filled by
 * CopyTo, so edits land on these objects rather than the passed-in ones. Changed fires after Add,
 * Copy and Remove, and whenever an item reports a property change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using LORDATIX.Collections;
using ZaldaTix.Common.Analyses.Grinding;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms
{
    public sealed class OptionsGrindersVM
    {
        #region --  Changed  --

        public event EventHandler Changed;
        #endregion

        #region --  Constructors  --

        public OptionsGrindersVM()
        {
            ViewModels = new ObservableItemCollection<GrinderVM>();
        }

        public OptionsGrindersVM(ICollection<Grinder> grinderModels) : this()
        {
            foreach (var grinder in grinderModels)
            {
                var newGrinder = new Grinder(grinder.Key);
                grinder.CopyTo(newGrinder, false);
                var vm = new GrinderVM(newGrinder);
                ViewModels.Add(vm);
            }
            if (ViewModels.Count > 0)
            {
                SelectedItem = ViewModels[0];
            }
            // Subscribed after the initial items are added, so loading them raises no Changed. The
            // parameterless constructor never subscribes.
            ViewModels.ItemPropertyChanged += ViewModels_ItemPropertyChanged;
        }
        #endregion

        private void ViewModels_ItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnChanged();
        }
        #region --  Properties  --

        public ObservableItemCollection<GrinderVM> ViewModels { get; }
        public GrinderVM SelectedItem { get; set; }
        public bool IsValid
        {
            get
            {
                // An empty list counts as invalid.
                if (ViewModels.Count > 0)
                {
                    return ViewModels.All(item => item.IsValid);
                }
                return false;
            }
        }
        #endregion

        #region --  Commands  --
        private void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }
        public void Add()
        {
            var newGrinder = new Grinder();
            newGrinder.Name.SetValue(CreateNewName("New grinder"));
            var vm = new GrinderVM(newGrinder);
            ViewModels.Add(vm);
            SelectedItem = vm;
            OnChanged();
        }

        public void Copy()
        {
            var newModel = new Grinder();
            // Requires a selected item. The copy takes that item's values, and its name becomes
            // "<name> - <Copy>", made unique by CreateNewName.
            SelectedItem.Model.CopyTo(newModel, false);
            newModel.Name.SetValue(CreateNewName($"{newModel.Name.GetValue()} - {Strings.Copy}"));
            var vm = new GrinderVM(newModel);
            ViewModels.Add(vm);
            SelectedItem = vm;
            OnChanged();
        }

        public void Remove()
        {
            var removed = SelectedItem;
            ViewModels.Remove(removed);
            SelectedItem = null;
            OnChanged();
        }

        private string CreateNewName(string requestedName)
        {
            var testName = requestedName;
            // Example: with "New grinder" and "New grinder (2)" present (Count 2), i=1 tries
            // "(2)", which is taken, and i=2 tries "(3)", which is free. Suffixes run from 2 to
            // Count+1, giving Count+1 candidates for Count names, so a free one is always found.
            // Names are matched case-sensitively.
            if (ViewModels.Any(item => item.Name == testName))
            {
                for (var i = 1; i < ViewModels.Count + 1; i++)
                {
                    testName = $"{requestedName} ({i + 1})";
                    if (!ViewModels.Any(item => item.Name == testName))
                    {
                        break;
                    }
                }
            }
            return testName;
        }
        #endregion
    }
}
