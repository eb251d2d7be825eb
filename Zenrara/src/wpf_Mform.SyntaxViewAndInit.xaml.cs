namespace Zenrara
{
    using System;
    using System.Windows;
    using System.Windows.Markup;

    public partial class wpf_Mform : Window, IComponentConnector
    {
        public bool IsPathDiagramView()
        {
            var isSelected = TabPathDiagram.IsSelected;
            return isSelected;
        }

        public bool IsSyntaxView()
        {
            var isSelected = TabSyntax.IsSelected;
            return isSelected;
        }

        internal void ShowSyntaxView()
        {
            TabControlView.SelectedItem = TabSyntax;
            UpdateLayout();
            var focused = editor.Focus();
        }

        private void TabSyntax_GotFocus(object sender, RoutedEventArgs e)
        {
            A.c1622352173cc444c92f7960df0a1f61e.cb7f263dcb98ce77e7171dce310ad3197();
        }

        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent()
        {
            if (c4c27b76841eb4374bcd6e7b5e525dcbf)
            {
                return;
            }
            c4c27b76841eb4374bcd6e7b5e525dcbf = true;
            var componentPath = A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(99919);
            System.Uri resourceLocator = new System.Uri(componentPath, System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        internal System.Delegate _CreateDelegateHelper(System.Type delegateType, string handler)
        {
            System.Delegate createdDelegate = System.Delegate.CreateDelegate(delegateType, this, handler);
            return createdDelegate;
        }
    }
}
