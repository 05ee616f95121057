// Stand-in for DevExpress WinForms (DevExpress.XtraEditors.DXErrorProvider): validation rules checked
// on editors, with the error shown through a System.Windows.Forms.ErrorProvider.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ValidationMode { Default, Auto, Manual }
    public enum ConditionOperator { None, Equals, NotEquals, Between, NotBetween, Less, Greater, GreaterOrEqual, LessOrEqual, BeginsWith, EndsWith, Contains, NotContains, Like, NotLike, IsBlank, IsNotBlank, AnyOf, NotAnyOf }

    public abstract class ValidationRuleBase
    {
        public string ErrorText { get; set; }
        public abstract bool Validate(Control control, object value);
    }

    /// <summary>Only the blank checks are used by the forms.</summary>
    public class ConditionValidationRule : ValidationRuleBase
    {
        public ConditionOperator ConditionOperator { get; set; }

        public override bool Validate(Control control, object value)
        {
            bool vazio = value == null || string.IsNullOrWhiteSpace(value.ToString());
            switch (ConditionOperator)
            {
                case ConditionOperator.IsNotBlank: return !vazio;
                case ConditionOperator.IsBlank: return vazio;
                default: return true;
            }
        }
    }

    public class DXValidationProvider : Component
    {
        private readonly Dictionary<Control, ValidationRuleBase> _regras = new Dictionary<Control, ValidationRuleBase>();
        private readonly ErrorProvider _erros = new ErrorProvider { BlinkStyle = ErrorBlinkStyle.NeverBlink };

        public ValidationMode ValidationMode { get; set; }

        public void SetValidationRule(Control control, ValidationRuleBase rule)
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
            bool valido = regra.Validate(control, valor);
            _erros.SetError(control, valido ? string.Empty : regra.ErrorText ?? string.Empty);
            return valido;
        }
    }
}
