/*
 * Defines the area-style wrappers and the picture wrappers that FieldWrapper.Create returns.
 * AreaField adds border settings and an anchor that only wrappers built with doAnchor true may
 * change. SolidAreaField adds growth and background for text-bearing fields, while BoxField and
 * LineField enable anchoring and add their own background or slant. The picture wrappers don't
 * derive from FieldWrapper and keep their own field reference and cached bounds. The bound ones
 * report a fixed name and a read-only picture, while UnboundImageField exposes name, anchor and
 * picture for editing.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Printing;
using Drawing = System.Drawing;
using C1.C1Report;
using C1.C1Report.Design;
using C1.C1Report.Util;

namespace ProjectSpecPrint
{
    /// <summary>
    /// Adds nothing to FieldWrapper, so the grid shows only the browsable base properties.
    /// </summary>
    public class PageBreakField : FieldWrapper
    {
        public PageBreakField(Field field)
            : base(field)
        {
        }
    }
    public class ItemLineNumberField : CalculatedField
    {
        /// <summary>
        /// Refers to the same Field the base keeps in i; the hiding Name below reads and writes
        /// through it.
        /// </summary>
        Field _field;
        public ItemLineNumberField(Field field) :
            base(field)
        {
            _field = field;
        }

		/// <summary>
		/// Hides FieldWrapper.Name with a version whose setter writes the current name back, so
		/// renaming is ignored. Create recognises this wrapper by the name
		/// AppGlobal.ItemLineNumber, and keeping that name is one condition for the field being
		/// wrapped the same way next time.
		/// </summary>
		[
		Category("Design"), ParenthesizePropertyName(true), MergableProperty(false),
        Description("The field's name."),
		DefaultValue(null)
		]
        public new string Name
        {
            get { return _field.Name; }
            set { _field.Name = _field.Name; }
        }
    }
	//
	// Serves as a base for fields that can be rendered on areas.
	//
	public abstract class AreaField : FieldWrapper
	{
		/// <summary>
		/// Set once by the constructor: BoxField and LineField pass true, and SolidAreaField passes
		/// false.
		/// </summary>
		bool _Anchor = false;

		// construction
		public AreaField(Field field, bool doAnchor = false)
            : base(field)
		{
			// doAnchor defaults to false, so a subclass calling base(field) without it gets a
			// locked anchor.
			_Anchor = doAnchor;
		}

		#region Layouts
		[
		Category("Layout"),
        Description("Gets or sets the field's vertical position relative to its containing Section."),
		DefaultValue(AnchorEnum.None),
		Browsable(false)
		]
		public AnchorEnum Anchor 
		{ 
			get { return i.Anchor; } 
			set 
			{
				// Without the flag the assignment is dropped while the getter still reports the
				// field's current anchor. Labels, subreports and other SolidAreaField types
				// therefore keep whatever anchor they had.
				if (_Anchor)
				{
					i.Anchor = value; 
				}
			}
		}

		#endregion

		#region Appearance
		[
		Category("Border"),
        Description("The field's border style."),
		DefaultValue(BorderStyleEnum.Transparent)
		]
		public BorderStyleEnum BorderStyle 
		{
			get { return i.BorderStyle; }
			set { i.BorderStyle = value; }
		}

		[
		Category("Border"),
		DefaultValue(0.0), 
		TypeConverter(typeof(PageUnitConverter)),
        Description("The width of the field's border or line.")
		]
		public double LineWidth 
		{
			get { return i.LineWidth; }
			set { i.LineWidth = value; }
		}

		[
		Category("Border"), 
        Description("The field's border color."),
		DefaultValue(typeof(Color), "Black")
		]
		public Color BorderColor 
		{
			get { return i.BorderColor; }
			set { i.BorderColor = value; }
		}
		#endregion
	}

    public abstract class SolidAreaField : AreaField
    {
        /// <summary>
        /// Always passes false, so no SolidAreaField subclass can change Anchor.
        /// </summary>
        public SolidAreaField(Field field)
            : base(field, false)
        {
        }

        // specific to field
        #region Layouts
        [
        Category("Layout"),
        DefaultValue(false),
        Description("Fields that grow push down the fields below them.")
        ]
        public virtual bool CanGrow
        {
            get { return i.CanGrow; }
            set { i.CanGrow = value; }
        }

        [
        Category("Layout"),
        DefaultValue(false),
        Description("Fields that can shrink push up the fields below them.")
        ]
        public virtual bool CanShrink
        {
            get { return i.CanShrink; }
            set { i.CanShrink = value; }
        }

        #endregion

        #region Appearance
        [
        Category("Appearance"), 
        Description("The field's background color. "),
        DefaultValue(typeof(Color), "Transparent")
        ]
        public virtual Color BackColor
        {
            get { return i.BackColor; }
            set { i.BackColor = value; }
        }


        #endregion
    }

	//
	// Wraps a box (no text).
	//
	public class BoxField : AreaField
    {
        // construction
        public BoxField(Field field) : base(field, true) { }

        // specific to field 
		#region Layouts		
		[
        Category("Appearance"),
        Description("The field's background color. "),
        DefaultValue(typeof(Color), "Transparent")
        ]
        public virtual Color BackColor
        {
            // AreaField has no background property, so BoxField declares its own. Create chose
            // this wrapper because the border or background was not transparent; setting both to
            // transparent makes Create skip BoxField the next time this field is wrapped.
            get { return i.BackColor; }
            set { i.BackColor = value; }
        }
        #endregion
    }

	//
	// Wraps a line (no text).
	//
	public class LineField : AreaField
	{
        public LineField(Field field) : base(field, true) { }

        // specific to field
		#region Appearance		
		[
		Category("Border"), 
        Description("Specifies whether a line should be drawn across the field (as opposed to a box around the field)."),
		DefaultValue(LineSlantEnum.NoSlant)
		]
		public LineSlantEnum LineSlant
		{
			get { return i.LineSlant; }
			set 
			{ 
				// NoSlant is rejected because Create treats a field as a line only while its slant
				// is not NoSlant and its border is visible. Without the slant, the field would be
				// classified as a box or something else.
				if (value != LineSlantEnum.NoSlant) 
				{
					i.LineSlant = value; 
				}
			}
		}
		#endregion
	}

	//
	// Wraps an image field.
	//
	public class BoundPictureField
    {
        /// <summary>
        /// Protected so the subclasses can reach the field. This class does not derive from
        /// FieldWrapper, so there is no implicit conversion back to Field.
        /// </summary>
        protected Field _field;
        /// <summary>
        /// Filled lazily by Bounds and reused on later reads.
        /// </summary>
        FieldBounds _bounds;

        public BoundPictureField(Field field)
        {
            _field = field;
        }

		#region Design
        [
        Category("Design"),
        DefaultValue(true),
        Description("Specifies whether the Field will be rendered in the report.")
        ]
        public bool Visible
        {
            get { return _field.Visible; }
            set { _field.Visible = value; }
        }

        [
        Category("Design"),
        TypeConverter(typeof(StringConverter)),
        DefaultValue(null),
        Browsable(false)
        ]
        public object Tag
        {
            get { return _field.Tag; }
            set { _field.Tag = value; }
        }
        #endregion

        // specific to field 
		#region Layout
        [
        Category("Layout"),
        DefaultValue(false),
        Browsable(false)
        ]
        public virtual bool CanGrow
        {
            // CanGrow and CanShrink are hidden from the grid but still settable from code.
            get { return _field.CanGrow; }
            set { _field.CanGrow = value; }
        }

        [
        Category("Layout"),
        DefaultValue(false),
        Browsable(false)
        ]
        public virtual bool CanShrink
        {
            get { return _field.CanShrink; }
            set { _field.CanShrink = value; }
        }
        [
        Category("Layout"),
        TypeConverter(typeof(ExpandableObjectConverter)),
        Description("The field's size and location within the section in twips. "),
        Browsable(false)
        ]
        public FieldBounds Bounds
        {
            get
            {
                if (_bounds == null)
                {
                    _bounds = new FieldBounds(_field);
                }
                return _bounds;
            }
        }

		[
        Category("Layout"),
        DefaultValue(ForcePageBreakEnum.None),
        Browsable(false)
        ]
        public ForcePageBreakEnum ForcePageBreak
        {
            get { return _field.ForcePageBreak; }
            set { _field.ForcePageBreak = value; }
        }
		#endregion

		#region Appearance
        [
        Category("Appearance"), 
        Description("The field's background color. "),
        DefaultValue(typeof(Color), "Transparent")
        ]
        public virtual Color BackColor
        {
            // With no AreaField base, the picture wrappers redeclare background and border
            // properties, each forwarded straight to the field.
            get { return _field.BackColor; }
            set { _field.BackColor = value; }
        }
                        
		[
        Category("Appearance"),
        DefaultValue(null),
        ReadOnly(true),
		Description("A picture to display on the field."),
		Editor(typeof(PictureHolderEditor),typeof(UITypeEditor))
        ]
        public object Picture
        {
            // Read-only here, with no setter and ReadOnly(true), so the bound picture can be
            // viewed but not replaced through this wrapper.
            get { return _field.Picture; }
        }
		
		[
        Category("Appearance"),
        DefaultValue(PictureAlignEnum.LeftTop),
        Description("Gets or sets how field pictures should be the aligned."),
		Editor(typeof(PictureAlignEditor),typeof(UITypeEditor))
        ]
        public PictureAlignEnum PictureAlign
        {
            get { return _field.PictureAlign; }
            set { _field.PictureAlign = value; }
        }

        [
        Category("Appearance"),
        DefaultValue(PictureScaleEnum.Scale),
        Description("Gets or sets how images should be the scaled to fit within the field area.")
        ]
        public PictureScaleEnum PictureScale
        {
            get { return _field.PictureScale; }
            set { _field.PictureScale = value; }
        }
		#endregion

		#region Border
		[
		Category("Border"),
        Description("The field's border style."),
		DefaultValue(BorderStyleEnum.Transparent)
		]
		public BorderStyleEnum BorderStyle 
		{
			// Border settings are forwarded one-to-one, with no guard on any value.
			get { return _field.BorderStyle; }
			set { _field.BorderStyle = value; }
		}

		[
		Category("Border"),
		DefaultValue(0.0), 
		TypeConverter(typeof(PageUnitConverter)),
        Description("The width of the field's border or line.")
		]
		public double LineWidth 
		{
			get { return _field.LineWidth; }
			set { _field.LineWidth = value; }
		}

		[
		Category("Border"), 
        Description("The field's border color."),
		DefaultValue(typeof(Color), "Black")
		]
		public Color BorderColor 
		{
			get { return _field.BorderColor; }
			set { _field.BorderColor = value; }
		}
		#endregion
	}
	/// <summary>
	/// Create chooses this wrapper for a picture field named "CompletePicture".
	/// </summary>
	public class BoundCompletePictureField : BoundPictureField
	{
        public BoundCompletePictureField(Field field) : base(field) { }

		#region Design
		[
		Category("Design"), ParenthesizePropertyName(true), MergableProperty(false),
        Description("The field's name."),
		DefaultValue(null),
        ReadOnly(true)
		]
		public string Name 
		{ 
            // Returns the constant rather than reading the field, matching the name Create tested;
            // with no setter, the name can't be changed in the grid.
            get { return "CompletePicture"; }
		}
		#endregion
    }
	/// <summary>
	/// Create chooses this wrapper for a picture field named "BoundPictureField"; its Name is
	/// likewise a fixed, read-only constant.
	/// </summary>
	public class BoundPartImageField : BoundPictureField
	{
       public BoundPartImageField(Field field) : base(field) { }

		#region Design
		[
		Category("Design"), ParenthesizePropertyName(true), MergableProperty(false),
        Description("The field's name."),
		DefaultValue(null),
        ReadOnly(true)
		]
		public string Name 
		{ 
			get { return "BoundPictureField"; }
		}
		#endregion
    }
	/// <summary>
	/// Editable wrapper for any picture field whose name is neither bound-picture name. Unlike the
	/// bound wrappers, it exposes Name, Anchor and a settable Picture.
	/// </summary>
	public class UnboundImageField
	{
 		Field _field;

 		public UnboundImageField(Field field) 
		{ 
			_field = field;
		}

        #region Design

		[
		Category("Design"), ParenthesizePropertyName(true), 
        Description("The field's name."),
        MergableProperty(false),
		DefaultValue(null)
		]
		public string Name 
		{ 
            get 
            {
                return _field.Name;
            }
            set
            {
                // Renaming to "CompletePicture" or "BoundPictureField" makes Create return a
                // read-only bound wrapper the next time this field is wrapped.
                _field.Name = value;
            }
		}
		[
        Category("Design"),
        DefaultValue(true),
        Description("Specifies whether the Field will be rendered in the report.")
        ]
        public bool Visible
        {
            get { return _field.Visible; }
            set { _field.Visible = value; }
        }

        [
        Category("Design"),
        TypeConverter(typeof(StringConverter)),
        DefaultValue(null),
        Browsable(false)
        ]
        public object Tag
        {
            get { return _field.Tag; }
            set { _field.Tag = value; }
        }
		#endregion

		#region Layout
        [
        Category("Layout"),
        DefaultValue(false),
        Browsable(false)
        ]
        public virtual bool CanGrow
        {
            get { return _field.CanGrow; }
            set { _field.CanGrow = value; }
        }

        [
        Category("Layout"),
        DefaultValue(false),
        Browsable(false)
        ]
        public virtual bool CanShrink
        {
            get { return _field.CanShrink; }
            set { _field.CanShrink = value; }
        }

        /// <summary>
        /// Created on the first read of Bounds and returned on every later read.
        /// </summary>
        FieldBounds _bounds;

        /// <summary>
        /// Browsable(true) here, whereas the bound picture wrappers hide Bounds, so only unbound
        /// images can be moved or resized through the grid.
        /// </summary>
        [
        Category("Layout"),
        TypeConverter(typeof(ExpandableObjectConverter)),
        Description("The field's size and location within the section in twips."),
        Browsable(true)
        ]
        public FieldBounds Bounds
        {
            get
            {
                if (_bounds == null)
                {
                    _bounds = new FieldBounds(_field);
                }
                return _bounds;
            }
        }
        [
        Category("Layout"),
        DefaultValue(ForcePageBreakEnum.None),
        Browsable(false)
        ]
        public ForcePageBreakEnum ForcePageBreak
        {
            get { return _field.ForcePageBreak; }
            set { _field.ForcePageBreak = value; }
        }

        /// <summary>
        /// Unlike AreaField.Anchor, this setter has no guard, so every assignment reaches the
        /// field.
        /// </summary>
        [
        Category("Layout"),
        DefaultValue(AnchorEnum.None),
        Browsable(false),
        Description("Gets or sets the field's vertical position relative to its containing Section.")
        ]
        public AnchorEnum Anchor
        {
            get { return _field.Anchor; }
            set { _field.Anchor = value; }
        }
		#endregion

		#region Appearance
        [
        Category("Border"),
        Description("The field's border style."),
        DefaultValue(BorderStyleEnum.Transparent)
        ]
        public BorderStyleEnum BorderStyle
        {
            get { return _field.BorderStyle; }
            set { _field.BorderStyle = value; }
        }

        [
        Category("Border"),
        DefaultValue(0.0),
        TypeConverter(typeof(PageUnitConverter)),
        Description("The width of the field's border or line.")
        ]
        public double LineWidth
        {
            get { return _field.LineWidth; }
            set { _field.LineWidth = value; }
        }

        [
        Category("Border"),
        Description("The field's border color."),
        DefaultValue(typeof(Color), "Black")
        ]
        public Color BorderColor
        {
            get { return _field.BorderColor; }
            set { _field.BorderColor = value; }
        }

		[
        Category("Appearance"), 
        Description("The field's background color. "),
        DefaultValue(typeof(Color), "Transparent")
        ]
        public virtual Color BackColor
        {
            get { return _field.BackColor; }
            set { _field.BackColor = value; }
        }
		[
        Category("Appearance"),
        DefaultValue(PictureAlignEnum.LeftTop),
        Description("Gets or sets how field pictures should be the aligned."),
		Editor(typeof(PictureAlignEditor),typeof(UITypeEditor))
        ]
        public PictureAlignEnum PictureAlign
        {
            get { return _field.PictureAlign; }
            set { _field.PictureAlign = value; }
        }

        [
        Category("Appearance"),
        DefaultValue(PictureScaleEnum.Scale),
        Description("Gets or sets how images should be the scaled to fit within the field area.")
        ]
        public PictureScaleEnum PictureScale
        {
            get { return _field.PictureScale; }
            set { _field.PictureScale = value; }
        }
		/// <summary>
		/// Uses the standard ImageEditor, so the grid can load a new image into the field; an
		/// assigned null is passed to the field as is.
		/// </summary>
		[
        Category("Appearance"),
        DefaultValue(null),
		Description("A picture to display on the field."),
		Editor(typeof(System.Drawing.Design.ImageEditor),typeof(UITypeEditor))
        ]
        public object Picture
        {
            get { return _field.Picture; }
            set { _field.Picture = value; }
        }
		#endregion
	}
}
