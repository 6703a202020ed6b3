using System;
using System.Drawing;
using System.ComponentModel;
using C1.C1Report;

namespace ProjectSpecPrint
{
    /// <summary>
    /// Summary description for Section.
    /// </summary>
    public class SectionWrappers
    {
        protected Section _section;
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="section"></param>
        public SectionWrappers(Section section)
        {
            _section = section;
        }

        #region Create Section
        /// <summary>
        /// Creates the wrapper that matches the section's kind.
        /// </summary>
        /// <param name="section"></param>
        /// <returns></returns>
        public static object Create(Section section)
        {
            // Only a Tag exactly equal to the string "GroupSection" picks the group wrapper; a
            // null or other tag gives the plain section wrapper.
            if ("GroupSection".Equals(section.Tag))
            {
                return new GroupSectionField(section);
            }
            return new SectionField(section);
        }
        #endregion

        /// <summary>
        /// Gets the underlying section.
        /// </summary>
        public static implicit operator Section(SectionWrappers wrapper)
        {
            // Allows a wrapper to stand in for its Section in library calls.
            return wrapper._section;
        }

        #region Design
        /// <summary>
        /// Gets the root report.
        /// </summary>
        [Browsable(false)]
        public C1Report ParentReport
        {
            get
            {
                return _section.ParentReport;
            }
        }

        /// <summary>
        /// Gets or sets the section name.
        /// </summary>
        [Category("Design")]
        [ParenthesizePropertyName(true)]
        [MergableProperty(false)]
        [Description("The section name.")]
        [DefaultValue(null)]
        public string Name
        {
            get
            {
                return _section.Name;
            }

            set
            {
                // Renaming goes straight to the live section, so anything that looks sections up
                // by name sees the new name at once.
                _section.Name = value;
            }
        }

        /// <summary>
        /// set field whether visible or not
        /// </summary>
        [Category("Design")]
        [Description("Specifies whether the Section will be rendered in the report.")]
        [DefaultValue(true)]
        public bool Visible
        {
            get
            {
                // A hidden section is not rendered but stays in the report and keeps its settings.
                return _section.Visible;
            }
            set
            {
                _section.Visible = value;
            }
        }
        #endregion

    }

    #region Field 
    /// <summary>
    /// set Section field
    /// </summary>
    public class SectionField : SectionWrappers
    {
        /// <summary>
        /// Construct
        /// </summary>
        /// <param name="section"></param>
        public SectionField(Section section)
            : base(section) { }

        ///<summary>
        /// set Section fields back color
        /// </summary>
        [Category("Appearance")]
        [Description("Gets or sets the Section's background color. ")]
        [DefaultValue(typeof(Color), "White")]
        public virtual Color BackColor
        {
            get
            {
                return _section.BackColor;
            }
            set
            {
                _section.BackColor = value;
            }
        }

        /// <summary>
        /// set Section layout
        /// </summary>
        [Category("Layout")]
        [Description("Specifies whether the Section height should be automatically increased to fit its contents.")]
        [DefaultValue(true)]
        public virtual bool CanGrow
        {
            get
            {
                return _section.CanGrow;
            }
            set
            {
                _section.CanGrow = value;
            }
        }

        /// <summary>
        /// set Section layout
        /// </summary>
        [Category("Layout")]
        [Description("Specifies whether the Section height should be reduced when one or more fields shrink. ")]
        [DefaultValue(false)]
        public virtual bool CanShrink
        {
            get
            {
                return _section.CanShrink;
            }
            set
            {
                _section.CanShrink = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the Section is kept together on one page
        /// </summary>
        [Category("Layout")]
        [DefaultValue(true)]
        [Browsable(false)]
        public virtual bool KeepTogether
        {
            get
            {
                return _section.KeepTogether;
            }
            set
            {
                _section.KeepTogether = value;
            }
        }

        /// <summary>
        /// Gets or sets the page break behavior of the Section
        /// </summary>
        [Category("Layout")]
        [DefaultValue(ForcePageBreakEnum.jbForcePageBreakNone)]
        [Browsable(false)]
        public ForcePageBreakEnum ForcePageBreak
        {
            get
            {
                return _section.ForcePageBreak;
            }
            set
            {
                _section.ForcePageBreak = value;
            }
        }

        /// <summary>
        /// set Section height
        /// </summary>
        [Category("Layout")]
        [Description("The Section height in twips.")]
        public double Height
        {
            get
            {
                return _section.Height;
            }
            set
            {
                _section.Height = value;
            }
        }

    }
    #endregion

    #region Group Field
    /// <summary>
    /// Used for sections tagged as group sections; adds Repeat and shows the tag to the user.
    /// </summary>
    public class GroupSectionField : SectionField
    {
        /// <summary>
        /// Construct
        /// </summary>
        /// <param name="section"></param>
        public GroupSectionField(Section section) : base(section) { }
        /// <summary>
        /// set Section layout
        /// </summary>
        [Category("Layout")]
        [Description("Specifies whether the Section should be repeated at the top of every page.")]
        [DefaultValue(false)]
        public bool Repeat
        {
            get
            {
                return _section.Repeat;
            }
            set
            {
                _section.Repeat = value;
            }
        }

        /// <summary>
        /// set Section Tag
        /// </summary>
        [Category("Design")]
        [TypeConverter(typeof(StringConverter))]
        [DefaultValue("GroupSection")]
        [Description("Gets or sets extra data used by the calling program.")]
        [ReadOnly(true)]
        public object Tag
        {
            get
            {
                // Returns the constant and does not read the section's own Tag, so the grid shows
                // it even if the underlying tag differs.
                return "GroupSection";
            }
        }
    }
    #endregion
}
