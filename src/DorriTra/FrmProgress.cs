/*
 * Builds the borderless, screen-centered progress window with its status label and bottom progress
 * bar.
 */
namespace DorriTra
{
    public partial class FrmProgress
    {
        public FrmProgress()
        {
            InitializeComponent();
        }
    }
}
