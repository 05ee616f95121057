// Stand-in for DevExpress WinForms (DevExpress.XtraEditors.DXErrorProvider): validation rules checked
// on editors, with the error shown through a System.Windows.Forms.ErrorProvider.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ValidationMode { Default, Auto, Manual }
    public enum ConditionOperator { None, IsNotBlank }

    /// <summary>Only the IsNotBlank check is used by the forms.</summary>
    public class ConditionValidationRule
    {
        public ConditionOperator ConditionOperator { get; set; }
        public string ErrorText { get; set; }

        internal bool Validate(object value) =>
            ConditionOperator != ConditionOperator.IsNotBlank || (value != null && !string.IsNullOrWhiteSpace(value.ToString()));
    }

    public class DXValidationProvider : Component
    {
        private readonly Dictionary<Control, ConditionValidationRule> _regras = new Dictionary<Control, ConditionValidationRule>();
        private readonly ErrorProvider _erros = new ErrorProvider { BlinkStyle = ErrorBlinkStyle.NeverBlink };

        public ValidationMode ValidationMode { get; set; }

        public void SetValidationRule(Control control, ConditionValidationRule rule)
        {
            if (!_regras.ContainsKey(control))
                control.Validating += (s, e) => { if (ValidationMode == ValidationMode.Auto) Validate(control); };
            _regras[control] = rule;
        }

        /// <summary>Checks the control's rule, marks or clears its error and says whether it passed.</summary>
        public bool Validate(Control control)
        {
            if (!_regras.TryGetValue(control, out var regra)) return true;
            object valor = control is ComboBoxEdit combo ? combo.EditValue : control.Text;
            bool valido = regra.Validate(valor);
            _erros.SetError(control, valido ? string.Empty : regra.ErrorText ?? string.Empty);
            return valido;
        }
    }
}
