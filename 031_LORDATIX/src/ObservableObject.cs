/*
 * Base class that raises PropertyChanged when a setter stores a new value through Set or
 * SetProperty. Both compare the old and new values with the type's default equality comparer,
 * assign the value, and then raise the event. AllowEvents can turn raising off.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace LORDATIX
{
    public class ObservableObject : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Because of the Conditional attribute, calls to this method are removed outside DEBUG
        /// builds. It looks the name up on the runtime type, including static and nonpublic
        /// properties; a null or empty name passes.
        /// </summary>
        [Conditional("DEBUG")]
        [DebuggerStepThrough]
        public void VerifyPropertyName(string propertyName)
        {
            Type type = GetType();

            if (!string.IsNullOrEmpty(propertyName) && (type.GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic) == null))
            {
                throw new ArgumentException("Property not found", propertyName);
            }
        }

        public virtual void RaisePropertyChanged([CallerMemberName] string propertyName = null)
        {
            // While AllowEvents is false, changes are not signalled and are not queued for later.
            if (AllowEvents)
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        public bool AllowEvents { get; set; } = true;

        /// <summary>
        /// CallerMemberName fills in the calling property's name, so a setter can call Set(ref
        /// field, value) without naming itself.
        /// </summary>
        protected bool Set<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null) => this.Set(propertyName, ref field, newValue);

        /// <summary>
        /// Returns false and raises nothing when the value is equal to the current one, so setting
        /// the same value twice raises the event once.
        /// </summary>
        protected bool Set<T>(string propertyName, ref T field, T newValue)
        {
            if (EqualityComparer<T>.Default.Equals(field, newValue))
            {
                return false;
            }

            field = newValue;
            RaisePropertyChanged(propertyName);
            return true;
        }

        protected bool SetProperty<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null) => this.SetProperty(propertyName, ref field, newValue);

        /// <summary>
        /// Behaves the same as Set.
        /// </summary>
        protected bool SetProperty<T>(string propertyName, ref T field, T newValue)
        {
            if (EqualityComparer<T>.Default.Equals(field, newValue))
            {
                return false;
            }

            field = newValue;
            RaisePropertyChanged(propertyName);
            return true;
        }
    }

}
