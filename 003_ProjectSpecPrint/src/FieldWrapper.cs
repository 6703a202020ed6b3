/*
 * Wraps a report Field in objects whose attributed properties decide what a property grid shows
 * and allows. Create classifies a field by testing its properties in a fixed order. It returns a
 * matching wrapper, the raw Field, or a picture wrapper that does not derive from this class,
 * hence the object return type. FieldWrapper itself forwards name, visibility, tag, bounds and
 * page-break settings straight to the wrapped field, and converts back to it implicitly.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.C1Report;
using C1.C1Report.Design;
using C1.C1Report.Util;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
	//
	// Serves as a base for all field wrappers.
	// Implements properties common to all fields.
	//
	[DefaultProperty("Name")]
	public class FieldWrapper
	{
		//
		// Protected
		//
		protected Field i;

		// construction
		public FieldWrapper(Field field)
		{
			// i is the single field that every property reads and writes; the wrapper keeps no
			// separate copy of its values.
			i = field;
		}

		// factory method: takes Field and returns appropriate wrapper
		public static object Create(Field field)
		{
            // check for specific field types
            if (field.Tag as string == "Gradient")
            {
                // The first matching test wins, so order matters. A subreport field that also has
                // RTF set becomes a SubreportField, and a field with a visible slanted border and
                // text becomes a LineField. Gradient-tagged fields are returned unwrapped.
                return field;
            }
            else if (field.Subreport != null) 
			{
				return new SubreportField(field);
			}
			else if (field.RTF) 
			{
                return new RtfField(field);
			}
			else if (field.CheckBox != CheckBoxEnum.None) 
			{
				return new CheckBoxField(field);
			}
			else if (field.BarCode != BarCodeEnum.None) 
			{
				return new BarCodeField(field);
			}
			else if (field.Picture != null) 
			{
				// Pictures are told apart only by field name. Any other name, including a renamed
				// bound picture, gets the editable UnboundImageField.
				if (field.Name == "BoundPictureField")
				{
					return new BoundPartImageField(field);
				}
				else if (field.Name == "CompletePicture")
				{
					return new BoundCompletePictureField(field);
				}
				else
				{
					return new UnboundImageField(field);
				}
			}
			else if (field.BorderStyle != BorderStyleEnum.Transparent && field.LineSlant != LineSlantEnum.NoSlant)
            {
                return new LineField(field);
            }
            else if (field.Text != null && field.Text.Length > 0 &&
                field.Tag as string != "Gradient" &&
                field.Tag as string != AppGlobal.ItemLineTag)
			{

                // Reached only with non-empty text and a tag other than AppGlobal.ItemLineTag; the
                // Calculated flag then picks the wrapper.
                if (!field.Calculated)
                {
                    return new LabelField(field);
                }
                else
                {
                    return new CalculatedField(field);
                }
            }
            else if (field.BorderStyle != BorderStyleEnum.Transparent || field.BackColor != System.Drawing.Color.Transparent)
            {
                return new BoxField(field);
            }
			else if (field.ForcePageBreak != ForcePageBreakEnum.None)
			{
				return new PageBreakField(field);
			}
            else if (field.Name == AppGlobal.ItemLineNumber)
            {
                // A field named AppGlobal.ItemLineNumber lands here only if no earlier test
                // matched. For example, it must have no text (or carry the item-line tag), a
                // transparent border and background, and no forced page break.
                return new ItemLineNumberField(field);
            }
			else 
			{
				// if none of the above work... return the raw field
				return field;
			}
        }

		// convenience overload for Field[]
		public static object[] Create(object[] selection)
		{
			// Each element must be a Field, or the cast throws InvalidCastException. Results keep
			// the input order.
			object[] ret = new object[selection.Length];
			for (int i=0; i<ret.Length; i++)
				ret[i] = Create((Field)selection[i]);
			return ret;
		}

		// implicit operator back to raw field
		public static implicit operator Field(FieldWrapper wrapper)
		{
			// Converting a null wrapper to Field throws NullReferenceException here.
			return wrapper.i;
		}
		
        // properties common to all fields 
        #region Layouts

		[Browsable(false)]
		public C1Report ParentReport { get { return i.ParentReport; } }
		#endregion

		#region Design

		[
		Category("Design"), ParenthesizePropertyName(true), MergableProperty(false),
        Description("The field's name."),
		DefaultValue(null)
		]
		public string Name { 
			get { return i.Name; } 
			set { i.Name = value; }
		}

		[Category("Design"), DefaultValue(true),
        Description("Specifies whether the Field will be rendered in the report.")]
		public bool Visible { 
			get { return i.Visible; }
			set { i.Visible = value; }
		}

		[
		Category("Design"),
		TypeConverter(typeof(StringConverter)),
        Description("Gets or sets extra data used by the calling program."),
		DefaultValue(null),
		Browsable(false)
		]
		public object Tag { 
			get { return i.Tag; } 
			set { i.Tag = value; }
		}
		#endregion

		#region Layout

		FieldBounds _bounds;

		[
        Category("Layout"),
        TypeConverter(typeof(ExpandableObjectConverter)),
        Description("The field's size and location within the section in twips.")
        ]
        public FieldBounds Bounds
        {
            get
            {
                // Created on first read and cached, so every read returns the same FieldBounds
                // over this field.
                if (_bounds == null)
                {
                    _bounds = new FieldBounds(i);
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
            get { return i.ForcePageBreak; }
            set { i.ForcePageBreak = value; }
        }
        #endregion
	}
}
