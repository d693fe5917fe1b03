// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using EnvDTE;
using EnvDTE80;
using Microsoft.VisualStudio.CommandBars;

namespace VisualStudio
{
    /// <summary>A named command: a built-in one, or an add-in's, run through its IDTCommandTarget.</summary>
    [As(typeof(Command))]
    public sealed class CommandX
    {
        readonly CommandsX owner;
        public readonly AddInX AddIn;
        public readonly string ButtonText, Tooltip;

        public CommandX(CommandsX owner, AddInX addIn, string name, string buttonText, string tooltip)
        {
            this.owner = owner; AddIn = addIn; Name = name; ButtonText = buttonText; Tooltip = tooltip;
        }

        public string Name { get; }
        /// <summary>
        /// Setting Bindings only stores the value in this stub and binds no keyboard shortcut,
        /// unlike Visual Studio, which assigns the given shortcuts to the command.
        /// </summary>
        public object Bindings { get; set; } = new object[0];
        public DTE DTE => owner.Dte.Face;
        public bool IsAvailable => Status().HasFlag(vsCommandStatus.vsCommandStatusEnabled);

        public vsCommandStatus Status()
        {
            if (AddIn == null) return vsCommandStatus.vsCommandStatusSupported | vsCommandStatus.vsCommandStatusEnabled;
            var status = vsCommandStatus.vsCommandStatusUnsupported;
            object text = null;
            (AddIn.Instance as IDTCommandTarget)?.QueryStatus(Name, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, ref status, ref text);
            return status;
        }

        public void Execute(object argument = null)
        {
            if (AddIn == null) { owner.Dte.RunBuiltIn(Name); return; }
            if (!IsAvailable) throw new ArgumentException("Command \"" + Name + "\" is not available.");
            object output = null;
            bool handled = false;
            ((IDTCommandTarget)AddIn.Instance).Exec(Name, vsCommandExecOption.vsCommandExecOptionDoDefault, ref argument, ref output, ref handled);
        }

        public void Delete()
        {
            owner.Items.Remove(this);
            foreach (var bar in owner.Dte.Bars.All) foreach (var c in bar.Items.Where(c => c.Command == this).ToList()) c.Delete();
        }

        /// <summary>Puts a button for this command on a command bar.</summary>
        public object AddControl(object owner, int position = 1) =>
            Host.Wrap(((CommandBarX)Host.Unwrap(owner)).Add(MsoControlType.msoControlButton, position, this));
    }

    [As(typeof(Commands), typeof(Commands2))]
    public sealed class CommandsX
    {
        public readonly DteX Dte;
        public readonly List<CommandX> Items = new List<CommandX>();

        public CommandsX(DteX dte)
        {
            Dte = dte;
            foreach (var n in DteX.BuiltInCommands) Items.Add(new CommandX(this, null, n, n, n));
        }

        public DTE DTE => Dte.Face;
        public DTE Parent => Dte.Face;
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.ToList().GetEnumerator();
        public CommandX Find(string name) => Items.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        /// <summary>
        /// The ID argument is ignored in this stub, so a GUID string is looked up as a command
        /// name; Visual Studio uses a GUID index together with ID to pick the command.
        /// </summary>
        public Command Item(object index, int ID = -1) =>
            Host.Wrap<Command>(index is int i ? Items[i - 1] : Find((string)index) ?? throw new ArgumentException("The command \"" + index + "\" does not exist."));

        /// <summary>
        /// Only the add-in, name, button text and tooltip are used in this stub; the bitmap,
        /// context GUIDs, status value, style flags and control type are ignored, whereas Visual
        /// Studio uses them for the command's icon, initial state and the kind of control made for
        /// it.
        /// </summary>
        public Command AddNamedCommand2(AddIn AddInInstance, string Name, string ButtonText, string Tooltip, bool MSOButton, object Bitmap,
            ref object[] ContextUIGUIDs, int vsCommandStatusValue, int CommandStyleFlags, vsCommandControlType ControlType)
        {
            var addIn = (AddInX)Host.Unwrap(AddInInstance);
            var full = addIn.ProgID + "." + Name;
            if (Find(full) != null) throw new ArgumentException("A command with the name \"" + full + "\" already exists.");
            var c = new CommandX(this, addIn, full, ButtonText, Tooltip);
            Items.Add(c);
            return Host.Wrap<Command>(c);
        }
    }

    /// <summary>The command bars: the menu bar, tool bars and context menus, shown with Windows Forms strips.</summary>
    [As(typeof(_CommandBars), typeof(CommandBars))]
    public sealed class CommandBarsX
    {
        readonly DteX dte;
        public readonly List<CommandBarX> All = new List<CommandBarX>();
        public CommandBarsX(DteX dte) { this.dte = dte; }

        public CommandBarX Make(string name, MsoBarType type, MsoBarPosition position, bool builtIn, ToolStrip strip)
        {
            var bar = new CommandBarX(dte, name, type, position, builtIn, strip);
            All.Add(bar);
            return bar;
        }

        public int Count => All.Count;
        public IEnumerator GetEnumerator() => All.ToList().GetEnumerator();
        public CommandBar this[object index] =>
            Host.Wrap<CommandBar>(index is int i ? All[i - 1] : All.FirstOrDefault(b => b.Name == (string)index) ?? throw new ArgumentException("No command bar " + index));
        public DTE Parent => dte.Face;

        public CommandBar Add(object Name, object Position, object MenuBar, object Temporary)
        {
            var position = Position is int p ? (MsoBarPosition)p : Position is MsoBarPosition mp ? mp : MsoBarPosition.msoBarTop;
            ToolStrip strip = position == MsoBarPosition.msoBarPopup ? (ToolStrip)new ContextMenuStrip() : new ToolStrip { Visible = false, LayoutStyle = ToolStripLayoutStyle.Flow };
            if (position != MsoBarPosition.msoBarPopup) dte.MainForm.AddToolStrip(strip);
            var bar = Make((string)Name ?? "Custom " + All.Count, position == MsoBarPosition.msoBarPopup ? MsoBarType.msoBarTypePopup : MsoBarType.msoBarTypeNormal, position, false, strip);
            if (position != MsoBarPosition.msoBarPopup) bar.Visible = false;
            return Host.Wrap<CommandBar>(bar);
        }
    }

    [As(typeof(CommandBar))]
    public sealed class CommandBarX
    {
        readonly DteX dte;
        public readonly List<ControlX> Items = new List<ControlX>();
        public ToolStrip Strip;
        public ControlX Popup;

        public CommandBarX(DteX dte, string name, MsoBarType type, MsoBarPosition position, bool builtIn, ToolStrip strip)
        {
            this.dte = dte; Name = name; Type = type; Position = position; BuiltIn = builtIn; Strip = strip;
            if (strip is ContextMenuStrip menu) menu.Opening += (s, e) => Follow();
        }

        /// <summary>As Visual Studio does, greys each button whose command the add-in's QueryStatus says is not available.</summary>
        public void Follow()
        {
            foreach (var b in Items.OfType<ButtonX>().Where(b => b.Command != null)) b.Enabled = b.Command.IsAvailable;
        }

        public bool IsMenu => Type != MsoBarType.msoBarTypeNormal;
        public string Name { get; set; }
        public MsoBarType Type { get; }
        public bool BuiltIn { get; }
        public MsoBarPosition Position { get; set; }
        public int RowIndex { get; set; }
        public int Left { get => Strip?.Left ?? 0; set { if (Strip != null) Strip.Left = value; } }
        public int Top { get => Strip?.Top ?? 0; set { if (Strip != null) Strip.Top = value; } }
        public int Width { get => Strip?.Width ?? 0; set { if (Strip != null) Strip.Width = value; } }
        public int Height { get => Strip?.Height ?? 0; set { if (Strip != null) Strip.Height = value; } }
        // Kept apart from the strip's, which reads False while the main window is not shown.
        bool visible = true;
        public bool Visible
        {
            get => Type != MsoBarType.msoBarTypeNormal || visible;
            set { if (Type == MsoBarType.msoBarTypeNormal) Strip.Visible = visible = value; }
        }
        public object Parent => Popup != null ? Host.Wrap(Popup) : dte.Face;
        public CommandBarControls Controls => Host.Wrap<CommandBarControls>(new CommandBarControlsX(this));

        public ControlX Add(MsoControlType type, int before, CommandX command = null)
        {
            var c = type == MsoControlType.msoControlPopup ? (ControlX)new PopupX(this, dte) : new ButtonX(this);
            c.Command = command;
            if (command != null) { c.Caption = command.ButtonText; c.TooltipText = command.Tooltip; }
            Items.Insert(Math.Max(0, Math.Min(before - 1, Items.Count)), c);
            Rebuild();
            return c;
        }

        /// <summary>Lays the controls out again on the bar's strip or drop-down.</summary>
        public void Rebuild()
        {
            var target = Popup != null ? ((ToolStripDropDownItem)Popup.Item).DropDownItems : Strip.Items;
            target.Clear();
            foreach (var c in Items)
            {
                if (c.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(c.Item);
            }
        }

        public void Delete()
        {
            dte.Bars.All.Remove(this);
            foreach (var c in Items.ToList()) c.Delete();
            if (Popup == null) Strip.Dispose();
        }

        public void ShowPopup(object x = null, object y = null) =>
            ((ContextMenuStrip)Strip).Show(x is int px && y is int py ? new Point(px, py) : Cursor.Position);
    }

    [As(typeof(CommandBarControls))]
    public sealed class CommandBarControlsX
    {
        readonly CommandBarX bar;
        public CommandBarControlsX(CommandBarX bar) { this.bar = bar; }
        public int Count => bar.Items.Count;
        public CommandBar Parent => Host.Wrap<CommandBar>(bar);
        public IEnumerator GetEnumerator() => bar.Items.ToList().GetEnumerator();
        public CommandBarControl this[object index] =>
            Host.Wrap<CommandBarControl>(index is int i ? bar.Items[i - 1] : bar.Items.FirstOrDefault(c => c.Caption == (string)index) ?? throw new ArgumentException("No control " + index));

        /// <summary>
        /// Id, Parameter and Temporary are ignored in this stub, so a built-in control cannot be
        /// added by its Id; Office command bars use Id to add that built-in control.
        /// </summary>
        public CommandBarControl Add(object Type, object Id, object Parameter, object Before, object Temporary) =>
            Host.Wrap<CommandBarControl>(bar.Add(Type is MsoControlType t ? t : Type is int n ? (MsoControlType)n : MsoControlType.msoControlButton, Before is int b ? b : bar.Items.Count + 1));
    }

    /// <summary>A control on a command bar; its Windows Forms item is made for the bar it is on.</summary>
    public abstract class ControlX
    {
        public readonly CommandBarX Bar;
        public CommandX Command;
        public ToolStripItem Item;
        bool beginGroup, visible = true;

        protected ControlX(CommandBarX bar, ToolStripItem item) { Bar = bar; Item = item; }

        public string Caption { get => Item.Text; set { Item.Text = value; if (this is PopupX p) p.Own.Name = value.Replace("&", ""); } }
        public string TooltipText { get => Item.ToolTipText; set => Item.ToolTipText = value; }
        public bool Enabled { get => Item.Enabled; set => Item.Enabled = value; }
        public bool Visible { get => visible; set { visible = value; Item.Visible = value; } }
        public bool BeginGroup { get => beginGroup; set { beginGroup = value; Bar.Rebuild(); } }
        public string Tag { get; set; } = "";
        public string OnAction { get; set; } = "";
        public CommandBar Parent => Host.Wrap<CommandBar>(Bar);
        public abstract MsoControlType Type { get; }

        public virtual void Delete(object temporary = null)
        {
            Bar.Items.Remove(this);
            Bar.Rebuild();
        }
    }

    [As(typeof(_CommandBarButton), typeof(CommandBarButton), typeof(CommandBarControl))]
    public sealed class ButtonX : ControlX
    {
        public event _CommandBarButtonEvents_ClickEventHandler Click;

        public ButtonX(CommandBarX bar) : base(bar, bar.IsMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripButton())
        {
            // A command failing from a click is told, and the start goes on.
            Item.Click += (s, e) => { try { Execute(); } catch (Exception ex) { Console.Error.WriteLine("command " + Command?.Name + ": " + ex.Message); } };
        }

        public override MsoControlType Type => MsoControlType.msoControlButton;
        public MsoButtonStyle Style
        {
            get => Item.DisplayStyle == ToolStripItemDisplayStyle.Image ? MsoButtonStyle.msoButtonIcon : Item.DisplayStyle == ToolStripItemDisplayStyle.Text ? MsoButtonStyle.msoButtonCaption : MsoButtonStyle.msoButtonIconAndCaption;
            set => Item.DisplayStyle = value == MsoButtonStyle.msoButtonIcon && Item.Image != null ? ToolStripItemDisplayStyle.Image : value == MsoButtonStyle.msoButtonCaption || Item.Image == null ? ToolStripItemDisplayStyle.Text : ToolStripItemDisplayStyle.ImageAndText;
        }
        /// <summary>
        /// Picture always reads null here, and Mask ignores what is set and reads null, unlike
        /// Office command bars, which return the button's picture and use the mask for its
        /// transparent parts.
        /// </summary>
        public object Picture
        {
            get => null;
            set { try { Item.Image = AxPicture.ToImage(value); } catch (Exception) { } }
        }
        public object Mask { get => null; set { } }

        /// <summary>A click: Click handlers first, then the bound command unless a handler cancelled it.</summary>
        public void Execute()
        {
            bool cancel = false;
            Click?.Invoke(Host.Wrap<CommandBarButton>(this), ref cancel);
            if (!cancel && Command != null) Command.Execute();
        }
    }

    [As(typeof(CommandBarPopup), typeof(CommandBarControl))]
    public sealed class PopupX : ControlX
    {
        public readonly CommandBarX Own;

        public PopupX(CommandBarX bar, DteX dte) : base(bar, bar.IsMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripDropDownButton())
        {
            Own = dte.Bars.Make("", MsoBarType.msoBarTypePopup, MsoBarPosition.msoBarPopup, false, null);
            Own.Popup = this;
            ((ToolStripDropDownItem)Item).DropDownOpening += (s, e) => Own.Follow();
        }

        public override MsoControlType Type => MsoControlType.msoControlPopup;
        public CommandBar CommandBar => Host.Wrap<CommandBar>(Own);
        public CommandBarControls Controls => Own.Controls;

        public override void Delete(object temporary = null)
        {
            base.Delete(temporary);
            Own.Delete();
        }
    }

    /// <summary>Turns an OLE picture handed in by the add-in back into an image.</summary>
    sealed class AxPicture : AxHost
    {
        AxPicture() : base("00000000-0000-0000-0000-000000000000") { }
        public static Image ToImage(object p) => p == null ? null : GetPictureFromIPictureDisp(p);
    }
}
