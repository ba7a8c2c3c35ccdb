using SyreRa.EDGE;
using SyreRa.EDGE.Helpers;
using SyreRa.EDGE.Extra.Helpers;
using SyreRa.EDGE.Forms;

namespace EDGE.CustomForms.Controls
{
  public partial class DepthGridControl
  {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        this.SuspendLayout();
        // 
        // DepthGridControl
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.Name = "DepthGridControl";
        this.Size = new System.Drawing.Size(621, 502);
        this.ResumeLayout(false);

    }

    #endregion
  }
}
