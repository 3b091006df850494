/*
 * Carries the state a StateButton had before and after a change. StateButton's ButtonState setter
 * fills both values through the two-argument constructor when it raises StateChanged.
 */
using System;

namespace BootSkinVista
{
    public class StateChangedEventArgs : EventArgs
    {
        #region FIELDS
        private ButtonState _oldState;
        private ButtonState _newState;
        #endregion FIELDS

        #region CONSTRUCTORS
        /// <summary>
        /// Leaves both states at the enum's zero value; the properties are settable, so callers can
        /// fill them in afterwards.
        /// </summary>
        public StateChangedEventArgs()
        {
            
        }
        public StateChangedEventArgs(ButtonState oldState, ButtonState newState)
        {
            _oldState = oldState;
            _newState = newState;
        }
        #endregion CONSTRUCTORS

        #region PROPERTIES
        
        /// <summary>
        /// Represents previous state of the Control.
        /// </summary>
        public ButtonState OldState
        {
            get { return _oldState; }
            set { _oldState = value; }
        }

        /// <summary>
        /// Represents current state of the Control.
        /// </summary>
        public ButtonState NewState
        {
            get { return _newState; }
            set { _newState = value; }
        }

        #endregion PROPERTIES 
    }
}
