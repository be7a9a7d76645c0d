/*
 * Shows a list of EDML elements as a molecule diagram and writes edits from the diagram's labels
 * and from a side panel of entry groups back into those elements. UpdateMoleculeLayout turns each
 * element of SourceElements into a tree of atoms whose electrons carry either a text label or a
 * nested atom, and oMoleculeToEDMLBinding maps the bound atoms back to their elements. Edits are
 * routed by property name through the UpdateEDML* methods. Change Type clicks convert an element
 * and swap its references through UpdateSourceElements. Entry-field and menu edits end in a full
 * rebuild, so atom references and atom map entries last only until the next UpdateMoleculeLayout.
 */
using ZALDETIA.EDMLDesigner.Controls.GenericDEC;
using ZALDETIA.EDMLDesigner.Controls.MoleculeControls;
using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Mutator;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Value.FormulaVariable;
using ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements;
using WeltaRiaEditor;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ZALDETIA.EDMLDesigner.Controls
{

    public partial class EDMLMoleculeRenderControl : UserControl
    {

        /// <summary>
        /// Subscribers are called synchronously from inside the UpdateSourceElements walk, once for
        /// each slot that is swapped. At that moment some references to the old element may still
        /// be waiting to be replaced, and the diagram has not been rebuilt yet. The menu handlers
        /// call UpdateMoleculeLayout only after the walk returns.
        /// </summary>
        public event ElementTypeChangedHandler ElementTypeChanged;

        /// <summary>
        /// The sender that OnElementTypeChanged passes is this control, not the menu item or the
        /// element that changed.
        /// </summary>
        public delegate void ElementTypeChangedHandler(object sender, ElementTypeChangedEventArgs e);

        /// <summary>
        /// This holds the element that was replaced and its replacement; both are fixed at
        /// construction.
        /// </summary>
        public class ElementTypeChangedEventArgs : EventArgs
        {

            private AEDMLElement oOldElement;

            private AEDMLElement oNewElement;

            /// <summary>
            /// The first argument is the replaced element and the second its replacement, which is
            /// the order OnElementTypeChanged passes them in; swapping them here would report every
            /// conversion backwards.
            /// </summary>
            public ElementTypeChangedEventArgs(AEDMLElement NewOldElement, AEDMLElement NewNewElement)
            {
                oOldElement = NewOldElement;
                oNewElement = NewNewElement;
            }

            public AEDMLElement OldElement
            {
                get { return oOldElement; }
            }

            public AEDMLElement NewElement
            {
                get { return oNewElement; }
            }

        }








        /// <summary>
        /// The field initializer has already created oSourceElements, so this subscription cannot
        /// see a null list.
        /// </summary>
        public EDMLMoleculeRenderControl()
        {
            InitializeComponent();
            // From this point on, each Add or Remove on SourceElements rebuilds the whole diagram
            // synchronously, inside the caller's own call to the list.
            oSourceElements.ListChanged += oSourceProperties_ListChanged;
        }

        /// <summary>
        /// The list object is created once and SourceElements exposes no setter, so callers change
        /// it in place and the ListChanged subscription made in the constructor stays attached for
        /// the life of the control.
        /// </summary>
        private BindingList<AEDMLElement> oSourceElements = new BindingList<AEDMLElement>();
        public BindingList<AEDMLElement> SourceElements
        {
            get { return oSourceElements; }
        }

        /// <summary>
        /// This maps each drawn atom instance to its source element. The map is refilled on every
        /// diagram rebuild, so any atom reference held from before a rebuild is no longer a key.
        /// </summary>
        public Dictionary<AMoleculeElement, AEDMLElement> oMoleculeToEDMLBinding = new Dictionary<AMoleculeElement, AEDMLElement>();

        /// <summary>
        /// This maps each side-panel group to the element it edits. Nested groups are entered here
        /// as well as top-level ones.
        /// </summary>
        public Dictionary<GenericDEC.EntryFieldGroupControl, AEDMLElement> oEntryGroupToEDMLBinding = new Dictionary<GenericDEC.EntryFieldGroupControl, AEDMLElement>();

        /// <summary>
        /// Dispatches on EDMLElementType to the matching GenerateAtomFrom* builder for the six
        /// kinds handled at the top of SourceElements: models, properties, values, mutators,
        /// components and connection points. The builders create atoms for the element's children
        /// as they go, so the call returns a whole subtree rooted at oUpdatedAtom.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromEDMLElement(AEDMLElement SourceElement)
        {
            AtomMoleculeElement oUpdatedAtom = null;
            // The atoms built for this element, nested ones included, are added to the map by the
            // GenerateAtomFrom* calls below; UpdateMoleculeLayout clears it before a rebuild.

            switch (SourceElement.EDMLElementType)
            {
                case EDMLElementTypes.Model:
                    oUpdatedAtom = GenerateAtomFromModel((AModel)SourceElement);
                    break;
                case EDMLElementTypes.Property:
                    oUpdatedAtom = GenerateAtomFromProperty((AProperty)SourceElement);
                    break;
                case EDMLElementTypes.Value:
                    oUpdatedAtom = GenerateAtomFromValue((AValue)SourceElement);
                    break;
                case EDMLElementTypes.Mutator:
                    oUpdatedAtom = GenerateAtomFromMutator((AMutator)SourceElement);
                    break;
                case EDMLElementTypes.Component:
                    oUpdatedAtom = GenerateAtomFromComponent((AComponent)SourceElement);
                    break;
                case EDMLElementTypes.ConnectionPoint:
                    oUpdatedAtom = GenerateAtomFromConnectionPoint((AConnectionPoint)SourceElement);
                    break;
            }

            // The two angles differ by 2.25π − 0.25π = 2π, one full turn starting at π/4 (45°).
            oUpdatedAtom.AutoPositionElements((float)(Math.PI / 4), (float)(Math.PI * 2.25));

            // The returned atom is positioned but not yet drawn; UpdateMoleculeLayout adds it to
            // the render control's Atoms collection.
            return oUpdatedAtom;
        }

        /// <summary>
        /// Builds the atom for a model. Every model gets an ID label electron. Simple models also
        /// get an InheritedType label and one nested atom for each property and each component, in
        /// list order, so a simple model with two properties and one component ends up with five
        /// electrons.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromModel(AModel SourceModel)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Model";
            // Diameters across the builders are 1000 for models, 200 for properties and
            // components, 150 for connection points, 100 for values, mutators and points, and 70
            // for formula variables, so an atom's size shows its element kind.
            oAtomMolecule.Diameter = 1000;
            // The atom ID copies the element's UniqueID. ChangeTypeMenuItem_DropDownItemClicked
            // relies on this to reselect atoms after a rebuild, and AddVariableMenuItem_Click uses
            // it to find an atom's binding.
            oAtomMolecule.ID = SourceModel.UniqueID;

            // The label is created with the name "ID". That name is the key Label_TextChanged
            // passes to UpdateEDMLElement, where it reaches the "ID" case of the matching updater.
            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ID", 15, 0, GenerateGenericLabel("ID", SourceModel.ID)));

            // Only generic-type models get the inherited type, property and component electrons.
            if (SourceModel.Type == ModelTypes.SimpleModel)
            {
                // The cast is valid only because Type was just checked; a model whose Type reports
                // SimpleModel but whose runtime class differs would throw here.
                SimpleModel oModel = (SimpleModel)SourceModel;
                oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "InheritedType", 10, 0, GenerateGenericLabel("InheritedType", oModel.InheritedType)));

                // Each property becomes a full nested atom, so its whole subtree is built and
                // bound in oMoleculeToEDMLBinding before the next property is visited.
                foreach (AProperty oProperty in oModel.Properties)
                {
                    // The electron name carries the property ID, for example "P: Width" for a
                    // property with ID "Width".
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "P: " + oProperty.ID, 10, 0, GenerateAtomFromProperty(oProperty)));
                }
                foreach (AComponent oComponent in oModel.Components)
                {
                    // Component electrons are all named "C" with no ID suffix, unlike property
                    // electrons, so two components of one model differ only in the nested atoms
                    // they carry.
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "C", 10, 0, GenerateAtomFromComponent(oComponent)));
                }

            }

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a property: ID and ValueType label electrons first, then electrons
        /// that depend on the subtype. A standard property with a default value ends up with four
        /// electrons (ID, ValueType, FieldName, DefaultValue), while a generic property has only
        /// the first two.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromProperty(AProperty SourceProperty)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Property";
            oAtomMolecule.Diameter = 200;
            oAtomMolecule.ID = SourceProperty.UniqueID;

            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ID", 15, 0, GenerateGenericLabel("ID", SourceProperty.ID)));
            // The label name "ValueType" routes edits to the "ValueType" case of
            // UpdateEDMLProperty, which applies to every property subtype.
            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ValueType", 10, 0, GenerateGenericLabel("ValueType", SourceProperty.ValueType)));

            // If the type matches no case, the atom keeps the name "Property".
            switch (SourceProperty.Type)
            {
                case PropertyTypes.StandardProperty:
                    StandardProperty oStandardProperty = (StandardProperty)SourceProperty;
                    oAtomMolecule.Name = "Standard Property";
                    // Edits to this label reach UpdateEDMLStandardProperty, which writes FieldName
                    // only after the property's Type is confirmed as standard.
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "FieldName", 10, 0, GenerateGenericLabel("FieldName", oStandardProperty.FieldName)));
                    // A missing default value gets no electron; passing null to
                    // GenerateAtomFromValue would fail on UniqueID.
                    if (oStandardProperty.DefaultValue != null)
                    {
                        oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "DefaultValue", 10, 0, GenerateAtomFromValue(oStandardProperty.DefaultValue)));
                    }
                    break;
                case PropertyTypes.CustomProperty:
                    CustomProperty oCustomProperty = (CustomProperty)SourceProperty;
                    oAtomMolecule.Name = "Custom Property";
                    // GetValue becomes a nested value atom and SetMutator a nested mutator atom.
                    // Each is optional, so a custom property with neither shows only its ID and
                    // ValueType.
                    if (oCustomProperty.GetValue != null)
                    {
                        oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "GetValue", 10, 0, GenerateAtomFromValue(oCustomProperty.GetValue)));
                    }
                    if (oCustomProperty.SetMutator != null)
                    {
                        oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "SetMutator", 10, 0, GenerateAtomFromMutator(oCustomProperty.SetMutator)));
                    }
                    break;
                case PropertyTypes.GenericProperty:
                    GenericProperty oGenericProperty = (GenericProperty)SourceProperty;
                    oAtomMolecule.Name = "Generic Property";
                    break;
            }

            // The handler is attached before the atom is bound in the map. Nested atoms were
            // already bound by the recursive calls above, so children always enter the map before
            // their parent.
            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            // The atom was created in this method, so this Add cannot meet a duplicate key.
            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourceProperty);

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a value. Static, binding, formula and set values get electrons by
        /// subtype. A new-instance value matches no case, so its atom keeps the name "Value" and
        /// has no electrons, and its ValueType can be edited only from the side panel.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromValue(AValue SourceValue)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Value";
            oAtomMolecule.Diameter = 100;
            oAtomMolecule.FillBrush = Brushes.LightGreen;
            oAtomMolecule.ID = SourceValue.UniqueID;

            switch (SourceValue.Type)
            {
                // A static value shows its Value and ValueType as two labels, and
                // UpdateEDMLStaticValue writes both back.
                case ValueTypes.StaticValue:
                    StaticValue oStaticValue = (StaticValue)SourceValue;
                    oAtomMolecule.Name = "Static Value";
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Value", 10, 0, GenerateGenericLabel("Value", oStaticValue.Value)));
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ValueType", 10, 0, GenerateGenericLabel("ValueType", oStaticValue.ValueType)));
                    break;
                case ValueTypes.PropertyBinding:
                    PropertyBindingValue oPropertyBindingValue = (PropertyBindingValue)SourceValue;
                    oAtomMolecule.Name = "Property Binding Value";
                    // TargetElement is a plain string and shows as a label, while TargetProperty
                    // is an element and gets a whole nested property atom with its own binding.
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "TargetElement", 10, 0, GenerateGenericLabel("TargetElement", oPropertyBindingValue.TargetElement)));
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "TargetProperty", 10, 0, GenerateAtomFromProperty(oPropertyBindingValue.TargetProperty)));
                    break;
                case ValueTypes.Formula:
                    FormulaValue oFormulaValue = (FormulaValue)SourceValue;
                    oAtomMolecule.Name = "Formula Value";
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Formula", 20, 0, GenerateGenericLabel("Formula", oFormulaValue.Formula)));
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ValueType", 10, 0, GenerateGenericLabel("ValueType", oFormulaValue.ValueType)));
                    // Variables are added in list order after the Formula and ValueType labels, so
                    // the first variable is the third electron of the atom.
                    foreach (AFormulaVariable oVariable in oFormulaValue.Variables)
                    {
                        // The electron name carries the variable ID, so a variable added by
                        // AddVariableMenuItem_Click shows just "V: " until an ID is set.
                        oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "V: " + oVariable.ID, 10, 0, GenerateAtomFromFormulaVariable(oVariable)));
                    }
                    break;
                case ValueTypes.SetValue:
                    SetValue oSetValue = (SetValue)SourceValue;
                    oAtomMolecule.Name = "Set Value";
                    // A set value shows only its ValueType. It has no child elements for the
                    // UpdateSourceElements walk to visit either.
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ValueType", 10, 0, GenerateGenericLabel("ValueType", oSetValue.ValueType)));
                    break;
            }

            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            // Binding the value atom lets Label_TextChanged route edits of its Value, ValueType,
            // TargetElement and Formula labels to UpdateEDMLValue.
            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourceValue);

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a mutator. Only a property mutator gets electrons, two nested value
        /// atoms; a mutator of any other type is drawn as an empty "Mutator" atom.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromMutator(AMutator SourceMutator)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Mutator";
            oAtomMolecule.Diameter = 100;
            oAtomMolecule.FillBrush = Brushes.OrangeRed;
            oAtomMolecule.ID = SourceMutator.UniqueID;

            if (SourceMutator.Type == MutatorTypes.PropertyMutator)
            {
                PropertyMutator oPropertyMutator = (PropertyMutator)SourceMutator;
                oAtomMolecule.Name = "Property Mutator";
                // TargetProperty is built with GenerateAtomFromValue, so the diagram treats it as
                // a value atom, and selecting it offers the value types in the Change Type menu.
                oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "TargetProperty", 10, 0, GenerateAtomFromValue(oPropertyMutator.TargetProperty)));
                oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "MutationValue", 10, 0, GenerateAtomFromValue(oPropertyMutator.MutationValue)));

            }

            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            // Binding the mutator atom is what lets the "Set Value" rule in
            // OnSelectedMoleculeElementChanged find a mutator among the ancestors of a selected
            // value.
            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourceMutator);

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a component. Every component gets an ID label. Line components add a
        /// LineType label and electrons for their subtype's points and values. Radius components
        /// are renamed and get electrons for their subtype, while a line component keeps the name
        /// "Component".
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromComponent(AComponent SourceComponent)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Component";
            oAtomMolecule.Diameter = 200;
            oAtomMolecule.FillBrush = Brushes.Purple;
            oAtomMolecule.ID = SourceComponent.UniqueID;

            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ID", 15, 0, GenerateGenericLabel("ID", SourceComponent.ID)));

            switch (SourceComponent.Type)
            {
                case ComponentTypes.LineComponent:
                    ALineComponent oLineComponent = (ALineComponent)SourceComponent;
                    // The line electron shows the enum member name from ToString().
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "LineType", 15, 0, GenerateGenericLabel("LineType", oLineComponent.LineComponentType.ToString())));

                    switch (oLineComponent.LineComponentType)
                    {
                        case LineComponentTypes.StartPointEndPoint:
                            // Each cast relies on LineComponentType matching the runtime class, or
                            // it throws InvalidCastException.
                            StartPointEndPointLineComponent oStartPointEndPointLineComponent = (StartPointEndPointLineComponent)SourceComponent;
                            // The start and end points each become a nested point atom that
                            // carries its own X and Y value atoms, so this subtype adds at least
                            // six atoms below the component.
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "StartPoint", 10, 0, GenerateAtomFromPoint(oStartPointEndPointLineComponent.StartPoint)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "EndPoint", 10, 0, GenerateAtomFromPoint(oStartPointEndPointLineComponent.EndPoint)));
                            break;
                        case LineComponentTypes.StartPointLengthAngle:
                            StartPointLengthAngleLineComponent oStartPointLengthAngleLineComponent = (StartPointLengthAngleLineComponent)SourceComponent;
                            // This subtype shows a start point plus Length and Angle values.
                            // Length is added before Angle here, while the UpdateSourceElements
                            // walk visits Angle first.
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "StartPoint", 10, 0, GenerateAtomFromPoint(oStartPointLengthAngleLineComponent.StartPoint)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Length", 10, 0, GenerateAtomFromValue(oStartPointLengthAngleLineComponent.Length)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Angle", 10, 0, GenerateAtomFromValue(oStartPointLengthAngleLineComponent.Angle)));
                            break;
                        case LineComponentTypes.LastPointLengthAngle:
                            LastPointLengthAngleLineComponent LastPointLengthAngleLineComponent = (LastPointLengthAngleLineComponent)SourceComponent;
                            // The last-point subtype has no start point electron, only Length and
                            // Angle.
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Length", 10, 0, GenerateAtomFromValue(LastPointLengthAngleLineComponent.Length)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Angle", 10, 0, GenerateAtomFromValue(LastPointLengthAngleLineComponent.Angle)));
                            break;
                    }

                    break;
                case ComponentTypes.RadiusComponent:
                    ARadiusComponent oRadiusComponent = (ARadiusComponent)SourceComponent;
                    oAtomMolecule.Name = "Radius Component";
                    switch (oRadiusComponent.RadiusComponentType)
                    {
                        case RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent:
                            // The same rule applies here: RadiusComponentType must match the
                            // runtime class or the cast throws.
                            BrabeRenRadiusStartEndRadiusComponentRadiusComponent oBrabeRenRadiusStartEndRadiusComponentRadiusComponent = (BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceComponent;
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "BrabeRen", 10, 0, GenerateAtomFromPoint(oBrabeRenRadiusStartEndRadiusComponentRadiusComponent.BrabeRen)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Radius", 10, 0, GenerateAtomFromValue(oBrabeRenRadiusStartEndRadiusComponentRadiusComponent.Radius)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "StartAngle", 10, 0, GenerateAtomFromValue(oBrabeRenRadiusStartEndRadiusComponentRadiusComponent.StartAngle)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "EndAngle", 10, 0, GenerateAtomFromValue(oBrabeRenRadiusStartEndRadiusComponentRadiusComponent.EndAngle)));
                            break;
                        case RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent:
                            StartPointRadiusEndPointRadiusComponent oStartPointRadiusEndPointRadiusComponent = (StartPointRadiusEndPointRadiusComponent)SourceComponent;
                            // This subtype lists StartPoint, Radius and EndPoint in that order,
                            // which is the same order GenerateEntryGroup uses for its groups.
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "StartPoint", 10, 0, GenerateAtomFromPoint(oStartPointRadiusEndPointRadiusComponent.StartPoint)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Radius", 10, 0, GenerateAtomFromValue(oStartPointRadiusEndPointRadiusComponent.Radius)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "EndPoint", 10, 0, GenerateAtomFromPoint(oStartPointRadiusEndPointRadiusComponent.EndPoint)));
                            break;
                        case RadiusComponentTypes.LastPointRadiusEndPointRadiusComponent:
                            LastPointRadiusEndPointRadiusComponent oLastPointRadiusEndPointRadiusComponent = (LastPointRadiusEndPointRadiusComponent)SourceComponent;
                            // Radius comes first, then EndPoint; the side panel uses the same
                            // order.
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Radius", 10, 0, GenerateAtomFromValue(oLastPointRadiusEndPointRadiusComponent.Radius)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "EndPoint", 10, 0, GenerateAtomFromPoint(oLastPointRadiusEndPointRadiusComponent.EndPoint)));
                            break;
                        case RadiusComponentTypes.LastPointRadiusStartAngleEndAngleRadiusComponent:
                            LastPointRadiusStartAngleEndAngleRadiusComponent oLastPointRadiusStartAngleEndAngleRadiusComponent = (LastPointRadiusStartAngleEndAngleRadiusComponent)SourceComponent;
                            // Radius, StartAngle and EndAngle are shown; this subtype has no point
                            // electron.
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Radius", 10, 0, GenerateAtomFromValue(oLastPointRadiusStartAngleEndAngleRadiusComponent.Radius)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "StartAngle", 10, 0, GenerateAtomFromValue(oLastPointRadiusStartAngleEndAngleRadiusComponent.StartAngle)));
                            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "EndAngle", 10, 0, GenerateAtomFromValue(oLastPointRadiusStartAngleEndAngleRadiusComponent.EndAngle)));
                            break;
                    }
                    break;
            }



            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourceComponent);

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a point: a Firebrick atom with X and Y as nested value atoms, each
        /// bound and editable on its own.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromPoint(TwoDimensionalPoint SourcePoint)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Point";
            oAtomMolecule.Diameter = 100;
            oAtomMolecule.FillBrush = Brushes.Firebrick;
            oAtomMolecule.ID = SourcePoint.UniqueID;

            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "X", 10, 0, GenerateAtomFromValue(SourcePoint.X)));
            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Y", 10, 0, GenerateAtomFromValue(SourcePoint.Y)));

            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            // Binding the point atom lets its selection fill the side panel with the point's X and
            // Y groups, since GenerateEntryGroup has a Point case.
            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourcePoint);

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a formula variable. Only a standard variable gets electrons, an ID
        /// label and a nested value atom; other variable types are drawn as an empty "Formula
        /// Variable" atom.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromFormulaVariable(AFormulaVariable SourceVariable)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Formula Variable";
            oAtomMolecule.Diameter = 70;
            oAtomMolecule.FillBrush = Brushes.PaleVioletRed;
            oAtomMolecule.ID = SourceVariable.UniqueID;

            if (SourceVariable.Type == FormulaVariableTypes.StandardFormulaVariable)
            {
                StandardFormulaVariable oStandardFormulaVariable = (StandardFormulaVariable)SourceVariable;
                oAtomMolecule.Name = "Standard Variable";
                // Editing this label writes the variable's ID through
                // UpdateEDMLStandardFormulaVariable. The parent formula's "V: " electron name is
                // set only when atoms are built, and Label_TextChanged does not rebuild, so the
                // old name stays until the next rebuild.
                oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ID", 15, 0, GenerateGenericLabel("ID", oStandardFormulaVariable.ID)));
                oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Value", 10, 0, GenerateAtomFromValue(oStandardFormulaVariable.Value)));
            }

            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourceVariable);

            return oAtomMolecule;
        }

        /// <summary>
        /// Builds the atom for a connection point. Each one gets an ID label and a nested point
        /// atom for its location, and anchor connection points add ModelType and ConnectionPointID
        /// labels. This builder sets no FillBrush.
        /// </summary>
        public AtomMoleculeElement GenerateAtomFromConnectionPoint(AConnectionPoint SourceConnectionPoint)
        {
            AtomMoleculeElement oAtomMolecule = new AtomMoleculeElement();
            oAtomMolecule.Name = "Connection Point";
            oAtomMolecule.Diameter = 150;
            oAtomMolecule.ID = SourceConnectionPoint.UniqueID;


            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ID", 15, 0, GenerateGenericLabel("ID", SourceConnectionPoint.ID)));
            oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "Point", 10, 0, GenerateAtomFromPoint(SourceConnectionPoint.Point)));

            switch (SourceConnectionPoint.Type)
            {
                case ConnectionPointTypes.GenericConnectionPoint:
                    GenericConnectionPoint oGenericConnectionPoint = (GenericConnectionPoint)SourceConnectionPoint;
                    oAtomMolecule.Name = "Generic Connection Point";
                    break;
                case ConnectionPointTypes.AnchorConnectionPoint:
                    AnchorConnectionPoint oAnchorConnectionPoint = (AnchorConnectionPoint)SourceConnectionPoint;
                    oAtomMolecule.Name = "Anchor Connection Point";
                    // These two labels route to UpdateEDMLAnchorConnectionPoint, which
                    // UpdateEDMLConnectionPoint calls only for anchor connection points.
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ModelType", 10, 0, GenerateGenericLabel("ModelType", oAnchorConnectionPoint.ModelType)));
                    oAtomMolecule.Electrons.Add(new ElectronMoleculeElement(oAtomMolecule, "ConnectionPointID", 10, 0, GenerateGenericLabel("ConnectionPointID", oAnchorConnectionPoint.ConnectionPointID)));
                    break;
            }

            oAtomMolecule.ElectronPropertyChanged += Atom_ElectronPropertyChanged;

            oMoleculeToEDMLBinding.Add(oAtomMolecule, SourceConnectionPoint);

            return oAtomMolecule;
        }

        /// <summary>
        /// Every label is wired to Label_TextChanged, and its name becomes the property key for
        /// write-back. Labels are sized 100 by 20.
        /// </summary>
        public LabelElement GenerateGenericLabel(string SourceName, string SourceValue)
        {
            // Each call makes a fresh label and subscribes once, and every build calls this again
            // for new labels, so no label gets the handler twice.
            LabelElement oLabel = new LabelElement(SourceName, SourceValue, new SizeF(100, 20));
            oLabel.TextChanged += Label_TextChanged;
            return oLabel;
        }

        /// <summary>
        /// Each updater takes the element by ref because a "Type" change replaces it with the
        /// object ConvertType returns. The reassignments below carry that replacement back to
        /// SourceElement. Element types without a case here, such as points, are left unchanged.
        /// </summary>
        private void UpdateEDMLElement(ref AEDMLElement SourceElement, string PropertyName, object Value)
        {
            // The replacement reaches only the caller's variable. Neither binding map and not
            // SourceElements is changed here; swapping references inside the element tree is the
            // job of UpdateSourceElements.
            switch (SourceElement.EDMLElementType)
            {
                case EDMLElementTypes.Model:
                    // Each case casts to the family base class, passes that local by ref and
                    // copies it back. This is needed because C# accepts a ref argument only of the
                    // parameter's exact type, so a ref AEDMLElement cannot be passed as a ref
                    // AModel.
                    AModel oModel = (AModel)SourceElement;
                    UpdateEDMLModel(ref oModel, PropertyName, Value);
                    SourceElement = oModel; break;
                case EDMLElementTypes.Property:
                    AProperty oProperty = (AProperty)SourceElement;
                    UpdateEDMLProperty(ref oProperty, PropertyName, Value);
                    SourceElement = oProperty; break;
                case EDMLElementTypes.Value:
                    AValue oValue = (AValue)SourceElement;
                    UpdateEDMLValue(ref oValue, PropertyName, Value);
                    SourceElement = oValue; break;
                case EDMLElementTypes.Mutator:
                    AMutator oMutator = (AMutator)SourceElement;
                    UpdateEDMLMutator(ref oMutator, PropertyName, Value);
                    SourceElement = oMutator; break;
                // Formula variables appear only nested under formula values, and edits from their
                // atoms and groups arrive through this case.
                case EDMLElementTypes.FormulaVariable:
                    AFormulaVariable oFormulaVariable = (AFormulaVariable)SourceElement;
                    UpdateEDMLFormulaVariable(ref oFormulaVariable, PropertyName, Value);
                    SourceElement = oFormulaVariable; break;
                case EDMLElementTypes.Component:
                    AComponent oComponent = (AComponent)SourceElement;
                    UpdateEDMLComponent(ref oComponent, PropertyName, Value);
                    SourceElement = oComponent; break;
                case EDMLElementTypes.ConnectionPoint:
                    AConnectionPoint oConnectionPoint = (AConnectionPoint)SourceElement;
                    UpdateEDMLConnectionPoint(ref oConnectionPoint, PropertyName, Value);
                    SourceElement = oConnectionPoint; break;
            }
        }

        /// <summary>
        /// Writes model fields in two stages: "ID" applies to any model, then the simple-model
        /// fields. For PropertyName "InheritedType" the first switch matches nothing and
        /// UpdateEDMLGenericModel writes it; on a model of another type the same name changes
        /// nothing.
        /// </summary>
        private void UpdateEDMLModel(ref AModel SourceModel, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ID":
                    // Value.ToString() throws NullReferenceException on a null Value. The same
                    // holds in every updater below.
                    SourceModel.ID = Value.ToString();
                    break;
            }

            if (SourceModel.Type == ModelTypes.SimpleModel)
            {
                SimpleModel oModel = (SimpleModel)SourceModel;
                UpdateEDMLGenericModel(ref oModel, PropertyName, Value);
                SourceModel = oModel;
            }
        }

        private void UpdateEDMLGenericModel(ref SimpleModel SourceModel, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "InheritedType":
                    SourceModel.InheritedType = Value.ToString();
                    break;
            }
        }

        /// <summary>
        /// Writes property fields in two stages. ID and ValueType apply to every subtype, FieldName
        /// only to standard properties. For example, "FieldName" sent for a custom property matches
        /// no case in either stage and leaves the property unchanged.
        /// </summary>
        private void UpdateEDMLProperty(ref AProperty SourceProperty, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ID":
                    SourceProperty.ID = Value.ToString();
                    break;
                case "Type":
                    // Value must be a boxed PropertyTypes here. A string, which is what the label
                    // and entry-field handlers pass, fails this unboxing cast.
                    SourceProperty = SourceProperty.ConvertType((PropertyTypes)Value);
                    break;
                case "ValueType":
                    SourceProperty.ValueType = Value.ToString();
                    break;

            }

            // The type is checked after a possible conversion, so standard-only fields go to the
            // converted object.
            if (SourceProperty.Type == PropertyTypes.StandardProperty)
            {
                StandardProperty oProperty = (StandardProperty)SourceProperty;
                UpdateEDMLStandardProperty(ref oProperty, PropertyName, Value);
                SourceProperty = oProperty;
            }

        }

        private void UpdateEDMLStandardProperty(ref StandardProperty SourceProperty, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "FieldName":
                    SourceProperty.FieldName = Value.ToString();
                    break;
            }
        }

        /// <summary>
        /// Writes value fields in two stages: a possible type conversion, then the subtype's own
        /// fields. A name the subtype lacks is ignored; "Formula" sent for a static value, for
        /// example, falls through both switches.
        /// </summary>
        private void UpdateEDMLValue(ref AValue SourceValue, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "Type":
                    // Value must be a boxed ValueTypes. The switch below then uses the converted
                    // type, so subtype fields go to the new object.
                    SourceValue = SourceValue.ConvertType((ValueTypes)Value);
                    break;
            }


            // Each case cast must match the runtime class that Type reports, or it throws
            // InvalidCastException.
            switch (SourceValue.Type)
            {
                case ValueTypes.StaticValue:
                    StaticValue oValue = (StaticValue)SourceValue;
                    UpdateEDMLStaticValue(ref oValue, PropertyName, Value);
                    SourceValue = oValue;
                    break;
                case ValueTypes.PropertyBinding:
                    PropertyBindingValue oPropertyBinding = (PropertyBindingValue)SourceValue;
                    UpdateEDMLPropertyBindingValue(ref oPropertyBinding, PropertyName, Value);
                    SourceValue = oPropertyBinding;
                    break;
                case ValueTypes.Formula:
                    FormulaValue oFormula = (FormulaValue)SourceValue;
                    UpdateEDMLFormulaValue(ref oFormula, PropertyName, Value);
                    SourceValue = oFormula;
                    break;
                case ValueTypes.SetValue:
                    SetValue oSetValue = (SetValue)SourceValue;
                    UpdateEDMLSetValue(ref oSetValue, PropertyName, Value);
                    SourceValue = oSetValue;
                    break;
                case ValueTypes.NewInstance:
                    NewInstanceValue oNewInstanceValue = (NewInstanceValue)SourceValue;
                    UpdateEDMLNewInstanceValue(ref oNewInstanceValue, PropertyName, Value);
                    SourceValue = oNewInstanceValue;
                    break;
            }
        }

        /// <summary>
        /// Both static-value fields store the ToString form of Value, so a non-string value such as
        /// a double is kept as its text.
        /// </summary>
        private void UpdateEDMLStaticValue(ref StaticValue SourceValue, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "Value":
                    SourceValue.Value = Value.ToString();
                    break;
                case "ValueType":
                    SourceValue.ValueType = Value.ToString();
                    break;
            }
        }

        /// <summary>
        /// Only TargetElement is written. TargetProperty is an element with its own atom and group,
        /// and its fields are updated through those.
        /// </summary>
        private void UpdateEDMLPropertyBindingValue(ref PropertyBindingValue SourceValue, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "TargetElement":
                    SourceValue.TargetElement = Value.ToString();
                    break;
            }
        }

        private void UpdateEDMLFormulaValue(ref FormulaValue SourceValue, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "Formula":
                    SourceValue.Formula = Value.ToString();
                    break;
                case "ValueType":
                    SourceValue.ValueType = Value.ToString();
                    break;
            }
        }

        private void UpdateEDMLSetValue(ref SetValue SourceValue, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ValueType":
                    SourceValue.ValueType = Value.ToString();
                    break;
            }
        }

        private void UpdateEDMLNewInstanceValue(ref NewInstanceValue SourceValue, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ValueType":
                    SourceValue.ValueType = Value.ToString();
                    break;
            }
        }

        /// <summary>
        /// No mutator field is written here, so edits aimed at a mutator's own fields leave it
        /// unchanged.
        /// </summary>
        private void UpdateEDMLMutator(ref AMutator SourceMutator, string PropertyName, object Value)
        {
        }

        /// <summary>
        /// Only standard variables have writable fields; for any other variable type the call
        /// returns with no change.
        /// </summary>
        private void UpdateEDMLFormulaVariable(ref AFormulaVariable SourceVariable, string PropertyName, object Value)
        {
            if (SourceVariable.Type == FormulaVariableTypes.StandardFormulaVariable)
            {
                StandardFormulaVariable oStandardFormulaVariable = (StandardFormulaVariable)SourceVariable;
                UpdateEDMLStandardFormulaVariable(ref oStandardFormulaVariable, PropertyName, Value);
                SourceVariable = oStandardFormulaVariable;
            }
        }

        /// <summary>
        /// Only the ID is written. The variable's Value is an element of its own and is updated
        /// through its atom or its nested entry group.
        /// </summary>
        private void UpdateEDMLStandardFormulaVariable(ref StandardFormulaVariable SourceVariable, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ID":
                    SourceVariable.ID = Value.ToString();
                    break;
            }
        }

        /// <summary>
        /// Only the ID is written for components; their child values are updated through their own
        /// bound atoms and groups.
        /// </summary>
        private void UpdateEDMLComponent(ref AComponent SourceComponent, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ID":
                    SourceComponent.ID = Value.ToString();
                    break;
            }
        }

        private void UpdateEDMLConnectionPoint(ref AConnectionPoint SourceConnectionPoint, string PropertyName, object Value)
        {
            // "ID" applies to every connection point type before the anchor-only fields are tried.
            switch (PropertyName)
            {
                case "ID":
                    SourceConnectionPoint.ID = Value.ToString();
                    break;
            }

            // ModelType and ConnectionPointID apply only to anchor connection points. Other types
            // keep just the ID.
            if (SourceConnectionPoint.Type == ConnectionPointTypes.AnchorConnectionPoint)
            {
                AnchorConnectionPoint oAnchorConnectionPoint = (AnchorConnectionPoint)SourceConnectionPoint;
                UpdateEDMLAnchorConnectionPoint(ref oAnchorConnectionPoint, PropertyName, Value);
                SourceConnectionPoint = oAnchorConnectionPoint;
            }
        }

        private void UpdateEDMLAnchorConnectionPoint(ref AnchorConnectionPoint SourceConnectionPoint, string PropertyName, object Value)
        {
            switch (PropertyName)
            {
                case "ModelType":
                    SourceConnectionPoint.ModelType = Value.ToString();
                    break;
                case "ConnectionPointID":
                    SourceConnectionPoint.ConnectionPointID = Value.ToString();
                    break;
            }
        }

        /// <summary>
        /// Rebuilds the diagram from SourceElements. The atom map is cleared along with the drawn
        /// atoms so that it holds no atoms from an old build. oEntryGroupToEDMLBinding is left as
        /// it is, so groups made for earlier selections keep their entries. With an empty list the
        /// diagram ends up blank.
        /// </summary>
        private void UpdateMoleculeLayout()
        {
            // The whole diagram is rebuilt from scratch each time, so any atom reference held
            // elsewhere becomes stale after this call.
            oMoleculeRenderControl.Atoms.Clear();
            oMoleculeToEDMLBinding.Clear();
            // Atoms are added in list order, and each top-level element is built and positioned on
            // its own.
            foreach (AEDMLElement oProperty in oSourceElements)
            {
                AtomMoleculeElement oAtomMolecule = GenerateAtomFromEDMLElement(oProperty);
                // GenerateAtomFromEDMLElement is the only source of atoms here.
                if (oAtomMolecule != null)
                {
                    oMoleculeRenderControl.Atoms.Add(oAtomMolecule);
                }
            }
        }

        /// <summary>
        /// This replaces every reference to OldElement, compared with ==, found in SourceElements
        /// and in all nested slots. It raises ElementTypeChanged once for each slot replaced, so
        /// one conversion can raise the event several times when the element is referenced from
        /// more than one place.
        /// </summary>
        private void UpdateSourceElements(AEDMLElement OldElement, AEDMLElement NewElement)
        {
            // The loop reads Count on every pass, but assigning through the indexer keeps the
            // count, so each index is visited exactly once. For example, a static value used both
            // as a property's DefaultValue and as a point's X is replaced in both slots, and the
            // event fires twice.
            for (int i = 0; i < SourceElements.Count; i++)
            {
                if (SourceElements[i] == OldElement)
                {
                    // Assigning through the BindingList indexer raises ListChanged with
                    // ItemChanged. oSourceProperties_ListChanged ignores that, so the diagram is
                    // not rebuilt here and callers call UpdateMoleculeLayout themselves.
                    SourceElements[i] = NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                // The slot may have just been replaced, so the walk goes into NewElement's
                // children, not OldElement's. The continue statements only end this iteration,
                // just as break would.
                switch (SourceElements[i].EDMLElementType)
                {
                    case EDMLElementTypes.Model:
                        UpdateSourceElements((AModel)SourceElements[i], OldElement, NewElement); continue;
                    case EDMLElementTypes.Property:
                        UpdateSourceElements((AProperty)SourceElements[i], OldElement, NewElement); continue;
                    case EDMLElementTypes.Value:
                        UpdateSourceElements((AValue)SourceElements[i], OldElement, NewElement); continue;
                    case EDMLElementTypes.Mutator:
                        UpdateSourceElements((AMutator)SourceElements[i], OldElement, NewElement); continue;
                    case EDMLElementTypes.Component:
                        UpdateSourceElements((AComponent)SourceElements[i], OldElement, NewElement); continue;
                    case EDMLElementTypes.ConnectionPoint:
                        UpdateSourceElements((AConnectionPoint)SourceElements[i], OldElement, NewElement); continue;
                }
            }
        }

        /// <summary>
        /// Only simple models have child slots; models of other types end the walk here.
        /// </summary>
        private void UpdateSourceElements(AModel SourceModel, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceModel.Type == ModelTypes.SimpleModel)
            {
                UpdateSourceElements((SimpleModel)SourceModel, OldElement, NewElement);
            }
        }

        /// <summary>
        /// Properties are walked before components. Within each list, a slot is first compared and
        /// replaced, then descended into.
        /// </summary>
        private void UpdateSourceElements(SimpleModel SourceModel, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            for (int i = 0; i < SourceModel.Properties.Count; i++)
            {
                if (SourceModel.Properties[i] == OldElement)
                {
                    // NewElement must have the slot's type. A NewElement of another element family
                    // fails this cast with InvalidCastException, after the earlier slots have
                    // already been changed.
                    SourceModel.Properties[i] = (AProperty)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceModel.Properties[i], OldElement, NewElement);
            }
            for (int i = 0; i < SourceModel.Components.Count; i++)
            {
                if (SourceModel.Components[i] == OldElement)
                {
                    SourceModel.Components[i] = (AComponent)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceModel.Components[i], OldElement, NewElement);
            }
        }

        private void UpdateSourceElements(AProperty SourceProperty, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            // Only standard and custom properties are walked; a generic property has no child
            // slots here.
            switch (SourceProperty.Type)
            {
                case PropertyTypes.StandardProperty:
                    UpdateSourceElements((StandardProperty)SourceProperty, OldElement, NewElement); break;
                case PropertyTypes.CustomProperty:
                    UpdateSourceElements((CustomProperty)SourceProperty, OldElement, NewElement); break;
            }
        }

        /// <summary>
        /// The default value is walked only when present; a property without one has nothing below
        /// it to replace.
        /// </summary>
        private void UpdateSourceElements(StandardProperty SourceProperty, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceProperty.DefaultValue != null)
            {
                if (SourceProperty.DefaultValue == OldElement)
                {
                    SourceProperty.DefaultValue = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceProperty.DefaultValue, OldElement, NewElement);
            }
        }

        /// <summary>
        /// GetValue is walked before SetMutator, which fixes the order in which ElementTypeChanged
        /// fires for matches under each.
        /// </summary>
        private void UpdateSourceElements(CustomProperty SourceProperty, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceProperty.GetValue != null)
            {
                if (SourceProperty.GetValue == OldElement)
                {
                    SourceProperty.GetValue = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceProperty.GetValue, OldElement, NewElement);
            }
            if (SourceProperty.SetMutator != null)
            {
                if (SourceProperty.SetMutator == OldElement)
                {
                    SourceProperty.SetMutator = (AMutator)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceProperty.SetMutator, OldElement, NewElement);
            }
        }

        private void UpdateSourceElements(AValue SourceValue, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            // Only binding and formula values have child elements; static, set and new-instance
            // values end the walk.
            switch (SourceValue.Type)
            {
                case ValueTypes.PropertyBinding:
                    UpdateSourceElements((PropertyBindingValue)SourceValue, OldElement, NewElement); break;
                case ValueTypes.Formula:
                    UpdateSourceElements((FormulaValue)SourceValue, OldElement, NewElement); break;
            }
        }

        /// <summary>
        /// Only TargetProperty is walked; TargetElement is a string and holds no element.
        /// </summary>
        private void UpdateSourceElements(PropertyBindingValue SourceValue, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceValue.TargetProperty != null)
            {
                if (SourceValue.TargetProperty == OldElement)
                {
                    SourceValue.TargetProperty = (AProperty)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceValue.TargetProperty, OldElement, NewElement);
            }

        }

        /// <summary>
        /// Each variable slot is compared and then descended into, so a value nested in a standard
        /// variable is reached through the variable overload below.
        /// </summary>
        private void UpdateSourceElements(FormulaValue SourceValue, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            for (int i = 0; i < SourceValue.Variables.Count; i++)
            {
                if (SourceValue.Variables[i] == OldElement)
                {
                    SourceValue.Variables[i] = (AFormulaVariable)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceValue.Variables[i], OldElement, NewElement);
            }
        }

        /// <summary>
        /// Mutators of other types have no child slots to walk.
        /// </summary>
        private void UpdateSourceElements(AMutator SourceMutator, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceMutator.Type == MutatorTypes.PropertyMutator)
            {
                UpdateSourceElements((PropertyMutator)SourceMutator, OldElement, NewElement);
            }
        }

        private void UpdateSourceElements(PropertyMutator SourceMutator, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceMutator.TargetProperty != null)
            {
                if (SourceMutator.TargetProperty == OldElement)
                {
                    // This slot only accepts a PropertyBindingValue. If the converted
                    // TargetProperty becomes any other value type, this cast throws
                    // InvalidCastException, even though the atom and entry builders treat the slot
                    // as a plain AValue.
                    SourceMutator.TargetProperty = (PropertyBindingValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceMutator.TargetProperty, OldElement, NewElement);
            }
            if (SourceMutator.MutationValue != null)
            {
                if (SourceMutator.MutationValue == OldElement)
                {
                    SourceMutator.MutationValue = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceMutator.MutationValue, OldElement, NewElement);
            }
        }

        /// <summary>
        /// Only standard variables carry a Value to walk.
        /// </summary>
        private void UpdateSourceElements(AFormulaVariable SourceVariable, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceVariable.Type == FormulaVariableTypes.StandardFormulaVariable)
            {
                UpdateSourceElements((StandardFormulaVariable)SourceVariable, OldElement, NewElement);
            }
        }

        private void UpdateSourceElements(StandardFormulaVariable SourceVariable, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceVariable.Value != null)
            {
                if (SourceVariable.Value == OldElement)
                {
                    SourceVariable.Value = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceVariable.Value, OldElement, NewElement);
            }
        }

        /// <summary>
        /// Components are walked in two stages: first by Type to the line or radius base, then by
        /// subtype to the overload that knows the concrete slots.
        /// </summary>
        private void UpdateSourceElements(AComponent SourceComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            switch (SourceComponent.Type)
            {
                case ComponentTypes.LineComponent:
                    UpdateSourceElements((ALineComponent)SourceComponent, OldElement, NewElement); break;
                case ComponentTypes.RadiusComponent:
                    UpdateSourceElements((ARadiusComponent)SourceComponent, OldElement, NewElement); break;
            }
        }

        /// <summary>
        /// Each line subtype has its own overload because the three classes hold different slots;
        /// the last-point subtype has no start point to visit.
        /// </summary>
        private void UpdateSourceElements(ALineComponent SourceLineComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {

            switch (SourceLineComponent.LineComponentType)
            {
                case LineComponentTypes.StartPointEndPoint:
                    UpdateSourceElements((StartPointEndPointLineComponent)SourceLineComponent, OldElement, NewElement); break;
                case LineComponentTypes.StartPointLengthAngle:
                    UpdateSourceElements((StartPointLengthAngleLineComponent)SourceLineComponent, OldElement, NewElement); break;
                case LineComponentTypes.LastPointLengthAngle:
                    UpdateSourceElements((LastPointLengthAngleLineComponent)SourceLineComponent, OldElement, NewElement); break;
            }
        }

        /// <summary>
        /// StartPoint is visited before EndPoint, and each point's X and Y are then searched
        /// through the point overload.
        /// </summary>
        private void UpdateSourceElements(StartPointEndPointLineComponent SourceLineComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceLineComponent.StartPoint != null)
            {
                if (SourceLineComponent.StartPoint == OldElement)
                {
                    SourceLineComponent.StartPoint = (TwoDimensionalPoint)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.StartPoint, OldElement, NewElement);
            }
            if (SourceLineComponent.EndPoint != null)
            {
                if (SourceLineComponent.EndPoint == OldElement)
                {
                    SourceLineComponent.EndPoint = (TwoDimensionalPoint)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.EndPoint, OldElement, NewElement);
            }
        }

        /// <summary>
        /// Slots are visited as StartPoint, Angle, Length, so a value used as both Angle and Length
        /// raises the Angle event first.
        /// </summary>
        private void UpdateSourceElements(StartPointLengthAngleLineComponent SourceLineComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceLineComponent.StartPoint != null)
            {
                if (SourceLineComponent.StartPoint == OldElement)
                {
                    SourceLineComponent.StartPoint = (TwoDimensionalPoint)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.StartPoint, OldElement, NewElement);
            }
            if (SourceLineComponent.Angle != null)
            {
                if (SourceLineComponent.Angle == OldElement)
                {
                    SourceLineComponent.Angle = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.Angle, OldElement, NewElement);
            }
            if (SourceLineComponent.Length != null)
            {
                if (SourceLineComponent.Length == OldElement)
                {
                    SourceLineComponent.Length = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.Length, OldElement, NewElement);
            }
        }

        private void UpdateSourceElements(LastPointLengthAngleLineComponent SourceLineComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceLineComponent.Angle != null)
            {
                if (SourceLineComponent.Angle == OldElement)
                {
                    SourceLineComponent.Angle = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.Angle, OldElement, NewElement);
            }
            if (SourceLineComponent.Length != null)
            {
                if (SourceLineComponent.Length == OldElement)
                {
                    SourceLineComponent.Length = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceLineComponent.Length, OldElement, NewElement);
            }
        }

        /// <summary>
        /// The BrabeRen subtype's point and its three values are walked by the overload below.
        /// </summary>
        private void UpdateSourceElements(ARadiusComponent SourceRadiusComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            switch (SourceRadiusComponent.RadiusComponentType)
            {
                case RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent:
                    UpdateSourceElements((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceRadiusComponent, OldElement, NewElement); break;
            }
        }

        /// <summary>
        /// Slots are visited as BrabeRen, Radius, StartAngle, EndAngle. BrabeRen is a point, so its
        /// X and Y are also searched.
        /// </summary>
        private void UpdateSourceElements(BrabeRenRadiusStartEndRadiusComponentRadiusComponent SourceRadiusComponent, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceRadiusComponent.BrabeRen != null)
            {
                if (SourceRadiusComponent.BrabeRen == OldElement)
                {
                    SourceRadiusComponent.BrabeRen = (TwoDimensionalPoint)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceRadiusComponent.BrabeRen, OldElement, NewElement);
            }
            if (SourceRadiusComponent.Radius != null)
            {
                if (SourceRadiusComponent.Radius == OldElement)
                {
                    SourceRadiusComponent.Radius = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceRadiusComponent.Radius, OldElement, NewElement);
            }
            if (SourceRadiusComponent.StartAngle != null)
            {
                if (SourceRadiusComponent.StartAngle == OldElement)
                {
                    SourceRadiusComponent.StartAngle = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceRadiusComponent.StartAngle, OldElement, NewElement);
            }
            if (SourceRadiusComponent.EndAngle != null)
            {
                if (SourceRadiusComponent.EndAngle == OldElement)
                {
                    SourceRadiusComponent.EndAngle = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceRadiusComponent.EndAngle, OldElement, NewElement);
            }
        }

        /// <summary>
        /// Both coordinates are walked, so values nested in a point are replaced at any depth.
        /// </summary>
        private void UpdateSourceElements(TwoDimensionalPoint SourcePoint, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourcePoint.X != null)
            {
                if (SourcePoint.X == OldElement)
                {
                    SourcePoint.X = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourcePoint.X, OldElement, NewElement);
            }
            if (SourcePoint.Y != null)
            {
                if (SourcePoint.Y == OldElement)
                {
                    SourcePoint.Y = (AValue)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourcePoint.Y, OldElement, NewElement);
            }
        }

        /// <summary>
        /// The connection point's location is walked through the point overload above.
        /// </summary>
        private void UpdateSourceElements(AConnectionPoint SourceConnectionPoint, AEDMLElement OldElement, AEDMLElement NewElement)
        {
            if (SourceConnectionPoint.Point != null)
            {
                if (SourceConnectionPoint.Point == OldElement)
                {
                    SourceConnectionPoint.Point = (TwoDimensionalPoint)NewElement;
                    OnElementTypeChanged(OldElement, NewElement);
                }
                UpdateSourceElements(SourceConnectionPoint.Point, OldElement, NewElement);
            }
        }

        /// <summary>
        /// This builds the side-panel group for one element and recurses for each child element.
        /// Each nested group is registered in oEntryGroupToEDMLBinding and wired to
        /// EntryGroup_EntryFieldValidated, so an edit at any depth updates the element that owns
        /// that group.
        /// </summary>
        private EntryFieldGroupControl GenerateEntryGroup(AEDMLElement SourceElement, string NewID)
        {
            // A new group control is made on every call, one for each nested element as well, so
            // no group object is shared between two selections.
            GenericDEC.EntryFieldGroupControl oEditGroup = new GenericDEC.EntryFieldGroupControl();
            // NewID, such as "Default Value" or "Start Point", becomes the group's ID. Write-back
            // does not use it, since edits look up the group object itself in
            // oEntryGroupToEDMLBinding and take the field's ID as the property name.
            oEditGroup.ID = NewID;

            switch (SourceElement.EDMLElementType)
            {
                case EDMLElementTypes.Property:
                    // The field names given here must match the case strings in the UpdateEDML*
                    // switches, or edits to that field change nothing.
                    oEditGroup.EntryFields.Add(new EntryFieldControl("ID", ((AProperty)SourceElement).ID, ComboBoxStyle.Simple, "", ""));
                    // The ValueType choices come from CoreRoutines.GetAllStandardTypeNames, and
                    // the same call feeds every ValueType field in this method.
                    oEditGroup.EntryFields.Add(new EntryFieldControl("ValueType", ((AProperty)SourceElement).ValueType, ComboBoxStyle.DropDown, "", "", ZALDETIA.EDMLCore.CoreRoutines.GetAllStandardTypeNames()));
                    switch (((AProperty)SourceElement).Type)
                    {
                        case PropertyTypes.StandardProperty:
                            // FieldName is edited as text and written by
                            // UpdateEDMLStandardProperty.
                            oEditGroup.EntryFields.Add(new EntryFieldControl("FieldName", ((StandardProperty)SourceElement).FieldName, ComboBoxStyle.Simple, "", ""));
                            if (((StandardProperty)SourceElement).DefaultValue != null)
                            {
                                // A default value gets a nested group captioned "Default Value".
                                // When it is null no group is made, as in the atom builder.
                                oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StandardProperty)SourceElement).DefaultValue, "Default Value"));
                            }
                            break;
                        case PropertyTypes.CustomProperty:
                            if (((CustomProperty)SourceElement).GetValue != null)
                            {
                                // The get value and the set mutator each get a nested group only
                                // when present. The set mutator's group is captioned "Set Value",
                                // the same text as the SetValue value type, but the caption has no
                                // effect on write-back.
                                oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((CustomProperty)SourceElement).GetValue, "Get Value"));
                            }
                            if (((CustomProperty)SourceElement).SetMutator != null)
                            {
                                oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((CustomProperty)SourceElement).SetMutator, "Set Value"));
                            }
                            break;
                    }
                    break;
                case EDMLElementTypes.Value:
                    switch (((AValue)SourceElement).Type)
                    {
                        case ValueTypes.StaticValue:
                            // These are preset angles in radians, listed by their Key text and
                            // taken by their Value: Right 0, Up π/2 ≈ 1.5708, Left π ≈ 3.1416,
                            // Down 1.5π ≈ 4.7124.
                            oEditGroup.EntryFields.Add(new EntryFieldControl("Value", ((StaticValue)SourceElement).Value, ComboBoxStyle.DropDown, "Key", "Value", new object[] { new KeyValuePair<string, double>("Right Vector", 0), new KeyValuePair<string, double>("Up Vector", Math.PI / 2), new KeyValuePair<string, double>("Left Vector", Math.PI), new KeyValuePair<string, double>("Down Vector", Math.PI * 1.5) }));
                            oEditGroup.EntryFields.Add(new EntryFieldControl("ValueType", ((StaticValue)SourceElement).ValueType, ComboBoxStyle.DropDown, "", "", ZALDETIA.EDMLCore.CoreRoutines.GetAllStandardTypeNames()));
                            break;
                        case ValueTypes.PropertyBinding:
                            // "[CURRENT]" is the only preset offered for TargetElement, and the
                            // chosen text is written back by UpdateEDMLPropertyBindingValue.
                            oEditGroup.EntryFields.Add(new EntryFieldControl("TargetElement", ((PropertyBindingValue)SourceElement).TargetElement, ComboBoxStyle.DropDown, "", "", new string[] { "[CURRENT]" }));
                            // The target property gets a full nested property group, so its ID,
                            // ValueType and subtype fields are editable from inside the binding's
                            // group.
                            oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((PropertyBindingValue)SourceElement).TargetProperty, "Target Property"));
                            break;
                        case ValueTypes.NewInstance:
                            oEditGroup.EntryFields.Add(new EntryFieldControl("ValueType", ((NewInstanceValue)SourceElement).ValueType, ComboBoxStyle.DropDown, "", "", ZALDETIA.EDMLCore.CoreRoutines.GetAllStandardTypeNames()));
                            break;
                        case ValueTypes.SetValue:
                            oEditGroup.EntryFields.Add(new EntryFieldControl("ValueType", ((SetValue)SourceElement).ValueType, ComboBoxStyle.DropDown, "", "", ZALDETIA.EDMLCore.CoreRoutines.GetAllStandardTypeNames()));
                            break;
                        // A formula group holds the Formula and ValueType fields plus one nested
                        // "Variable" group for each variable, in list order.
                        case ValueTypes.Formula:
                            oEditGroup.EntryFields.Add(new EntryFieldControl("Formula", ((FormulaValue)SourceElement).Formula, ComboBoxStyle.Simple, "", ""));
                            oEditGroup.EntryFields.Add(new EntryFieldControl("ValueType", ((FormulaValue)SourceElement).ValueType, ComboBoxStyle.DropDown, "", "", ZALDETIA.EDMLCore.CoreRoutines.GetAllStandardTypeNames()));
                            // A foreach loop with an explicit element type casts each variable, so
                            // a variable of any other type throws InvalidCastException.
                            foreach (StandardFormulaVariable oVariable in ((FormulaValue)SourceElement).Variables)
                            {
                                oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(oVariable, "Variable"));
                            }
                            break;
                    }
                    break;
                // A mutator has no fields of its own here. A property mutator gets two nested
                // groups, "Target Property" and "Value", and other mutator types give an empty
                // group.
                case EDMLElementTypes.Mutator:
                    if (((AMutator)SourceElement).Type == MutatorTypes.PropertyMutator)
                    {
                        oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((PropertyMutator)SourceElement).TargetProperty, "Target Property"));
                        oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((PropertyMutator)SourceElement).MutationValue, "Value"));
                    }
                    break;
                case EDMLElementTypes.Component:
                    // Every component gets an editable ID field; the subtype decides which nested
                    // point and value groups follow.
                    oEditGroup.EntryFields.Add(new EntryFieldControl("ID", ((AComponent)SourceElement).ID, ComboBoxStyle.Simple, "", ""));
                    switch (((AComponent)SourceElement).Type)
                    {
                        case ComponentTypes.LineComponent:
                            switch (((ALineComponent)SourceElement).LineComponentType)
                            {
                                case LineComponentTypes.StartPointEndPoint:
                                    // Point slots get nested point groups, which hold X and Y
                                    // value groups in turn, so a start-point-end-point line shows
                                    // four value groups below its two point groups.
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointEndPointLineComponent)SourceElement).StartPoint, "Start Point"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointEndPointLineComponent)SourceElement).EndPoint, "End Point"));
                                    break;
                                case LineComponentTypes.StartPointLengthAngle:
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointLengthAngleLineComponent)SourceElement).StartPoint, "Start Point"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointLengthAngleLineComponent)SourceElement).Length, "Length"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointLengthAngleLineComponent)SourceElement).Angle, "Angle"));
                                    break;
                                case LineComponentTypes.LastPointLengthAngle:
                                    // This subtype has no start point group, matching its atom.
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointLengthAngleLineComponent)SourceElement).Length, "Length"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointLengthAngleLineComponent)SourceElement).Angle, "Angle"));
                                    break;
                            }
                            break;
                        case ComponentTypes.RadiusComponent:
                            switch (((ARadiusComponent)SourceElement).RadiusComponentType)
                            {
                                case RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent:
                                    // The point slot BrabeRen is shown under the caption "Center
                                    // Point"; the caption does not affect which field is written.
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceElement).BrabeRen, "Center Point"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceElement).Radius, "Radius"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceElement).StartAngle, "Start Angle"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceElement).EndAngle, "End Angle"));
                                    break;
                                case RadiusComponentTypes.LastPointRadiusStartAngleEndAngleRadiusComponent:
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointRadiusStartAngleEndAngleRadiusComponent)SourceElement).Radius, "Radius"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointRadiusStartAngleEndAngleRadiusComponent)SourceElement).StartAngle, "Start Angle"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointRadiusStartAngleEndAngleRadiusComponent)SourceElement).EndAngle, "End Angle"));
                                    break;
                                case RadiusComponentTypes.LastPointRadiusEndPointRadiusComponent:
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointRadiusEndPointRadiusComponent)SourceElement).Radius, "Radius"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((LastPointRadiusEndPointRadiusComponent)SourceElement).EndPoint, "End Point"));
                                    break;
                                case RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent:
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointRadiusEndPointRadiusComponent)SourceElement).StartPoint, "Start Point"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointRadiusEndPointRadiusComponent)SourceElement).Radius, "Radius"));
                                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StartPointRadiusEndPointRadiusComponent)SourceElement).EndPoint, "End Point"));
                                    break;
                            }
                            break;
                    }
                    break;
                // A point has no fields of its own; its coordinates appear as two nested value
                // groups, "X" and "Y".
                case EDMLElementTypes.Point:
                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((TwoDimensionalPoint)SourceElement).X, "X"));
                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((TwoDimensionalPoint)SourceElement).Y, "Y"));
                    break;
                // Connection points get an ID field, the anchor-only ModelType and
                // ConnectionPointID fields, and a "Location" group when a point is set.
                case EDMLElementTypes.ConnectionPoint:
                    oEditGroup.EntryFields.Add(new EntryFieldControl("ID", ((AConnectionPoint)SourceElement).ID, ComboBoxStyle.Simple, "", ""));
                    if (((AConnectionPoint)SourceElement).Type == ConnectionPointTypes.AnchorConnectionPoint)
                    {
                        oEditGroup.EntryFields.Add(new EntryFieldControl("ModelType", ((AnchorConnectionPoint)SourceElement).ModelType, ComboBoxStyle.Simple, "", ""));
                        oEditGroup.EntryFields.Add(new EntryFieldControl("ConnectionPointID", ((AnchorConnectionPoint)SourceElement).ConnectionPointID, ComboBoxStyle.Simple, "", ""));
                    }
                    if (((AConnectionPoint)SourceElement).Point != null)
                    {
                        oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((AConnectionPoint)SourceElement).Point, "Location"));
                    }
                    break;
                case EDMLElementTypes.FormulaVariable:
                    // This case casts straight to StandardFormulaVariable, whatever the variable's
                    // Type.
                    oEditGroup.EntryFields.Add(new EntryFieldControl("ID", ((StandardFormulaVariable)SourceElement).ID, ComboBoxStyle.Simple, "", ""));
                    // The variable's value gets a nested "Variable Value" group, so a standard
                    // variable's ID and its value are edited at two levels.
                    oEditGroup.EntryFieldGroups.Add(GenerateEntryGroup(((StandardFormulaVariable)SourceElement).Value, "Variable Value"));
                    break;
            }

            // The group is registered after its nested groups, so children enter the map first.
            // Each group is a new control, so Add never meets a duplicate key.
            oEntryGroupToEDMLBinding.Add(oEditGroup, SourceElement);

            // Every group gets this handler, nested ones too. The handler looks up the field's
            // parent group, so an edit is written to the element whose group holds the field.
            oEditGroup.EntryFieldValidated += EntryGroup_EntryFieldValidated;


            return oEditGroup;
        }

        /// <summary>
        /// This is raised once per replaced slot, with the element that was replaced and its
        /// replacement.
        /// </summary>
        protected virtual void OnElementTypeChanged(AEDMLElement OldElement, AEDMLElement NewElement)
        {
            // ElementTypeChanged is raised only when at least one handler is subscribed, and each
            // call builds fresh event args.
            if (ElementTypeChanged != null)
                ElementTypeChanged(this, new ElementTypeChangedEventArgs(OldElement, NewElement));
        }

        /// <summary>
        /// Rebuilds the context menu options and the side panel from the current selection. It runs
        /// after every selection change and again after a Change Type click, so anything it adds
        /// has to be cleared at its start, as the first lines do.
        /// </summary>
        protected virtual void OnSelectedMoleculeElementChanged()
        {

            // The options left from the previous selection are cleared first. Without this, menu
            // items bound to a previous element would stay offered.
            oMoleculeRenderControl.AvailableDropDownValues.Clear();
            oMoleculeRenderControl.MenuOptions.Clear();
            oMoleculeRenderControl.ValueEntryMethod = MoleculeControls.MoleculeRenderControl.ValueEntryMethods.None;

            // GetSelectionDetails is read once, after the reset, and its flags decide both the
            // entry method and whether the type menus are built.
            MoleculeControls.MoleculeRenderControl.SelectionDetails oSelectionDetails = oMoleculeRenderControl.GetSelectionDetails();

            if (oSelectionDetails.IsLabelSelected)
            {
                // A selected label switches to free text entry. The entry method was reset to None
                // above, so this is the only way it becomes FreeEntry here.
                oMoleculeRenderControl.ValueEntryMethod = MoleculeControls.MoleculeRenderControl.ValueEntryMethods.FreeEntry;

            }
            // The type-change options are built only for a single selected atom. With several
            // atoms selected, only the entry panel below is filled.
            if (oSelectionDetails.IsAtomSelected && !oSelectionDetails.MultipleElementsSelected)
            {
                // The first selected atom is cast to AtomMoleculeElement, and ContainsKey then
                // checks that it belongs to the current build. An atom with no binding, such as a
                // model atom, gets no menus.
                if (oMoleculeToEDMLBinding.ContainsKey((AtomMoleculeElement)oMoleculeRenderControl.SelectedAtoms[0]))
                {
                    //Update right click menu to add support for replacing the current element's type, i.e. standard property --> custom property etc.
                    AEDMLElement oSelectedElement = oMoleculeToEDMLBinding[(AtomMoleculeElement)oMoleculeRenderControl.SelectedAtoms[0]];
                    ToolStripMenuItem oChangeTypeMenuItem = new ToolStripMenuItem("Change Type");
                    Type oTypeList = null;

                    // The handler is attached to the parent menu item, so a click on any of its
                    // drop-down items arrives with that item as e.ClickedItem.
                    oChangeTypeMenuItem.DropDownItemClicked += ChangeTypeMenuItem_DropDownItemClicked;

                    switch (oSelectedElement.EDMLElementType)
                    {
                        case EDMLElementTypes.Property:
                            oTypeList = typeof(PropertyTypes); break;
                        case EDMLElementTypes.Value:
                            oTypeList = typeof(ValueTypes); break;
                        case EDMLElementTypes.Mutator:
                            oTypeList = typeof(MutatorTypes); break;
                        case EDMLElementTypes.Component:
                            oTypeList = typeof(ComponentTypes); break;
                    }

                    // oTypeList stays null for points, connection points and formula variables, so
                    // those get no Change Type menu. In that case the item built above is never
                    // added.
                    if (oTypeList != null)
                    {
                        // The Change Type item is added before its drop-down is filled. If every
                        // member were filtered out, it would remain in the menu with no choices.
                        oMoleculeRenderControl.MenuOptions.Add(oChangeTypeMenuItem);
                        // The case labels below are matched against the display text
                        // EnumHelper.ToList returns. If an enum's display name is renamed, its
                        // case stops matching and that type is always offered.
                        foreach (KeyValuePair<Enum, string> oType in ZALDETIA.EDMLCore.EnumHelper.ToList(oTypeList, true))
                        {
                            // Each enum member is offered unless one of the cases below turns
                            // bOkToAdd off. A name with no case, such as one of the other value
                            // types, is offered every time.
                            bool bOkToAdd = true;
                            switch (oType.Value)
                            {
                                // Standard and custom property types are offered only for a
                                // property nested under another atom.
                                case "Standard Property":
                                case "Custom Property":
                                    bOkToAdd = false;
                                    if (oMoleculeRenderControl.SelectedAtoms[0].GetParentBondedAtom() != null)
                                    {
                                        bOkToAdd = true;
                                    }
                                    break;
                                // Generic Property is offered only for a property atom with no
                                // parent atom.
                                case "Generic Property":
                                    bOkToAdd = false;
                                    // The two property rules split the choice: a property atom
                                    // with a parent bonded atom is offered Standard and Custom
                                    // Property, one without is offered Generic Property, and no
                                    // property atom is offered all three.
                                    if (oMoleculeRenderControl.SelectedAtoms[0].GetParentBondedAtom() == null)
                                    {
                                        bOkToAdd = true;
                                    }
                                    break;
                                // Set Value is offered only when some ancestor atom is bound to a
                                // mutator. Ancestors missing from the binding map are skipped, and
                                // the walk goes on up; the inner break ends it at the first
                                // mutator found.
                                case "Set Value":
                                    bOkToAdd = false;
                                    AtomMoleculeElement oParent = oMoleculeRenderControl.SelectedAtoms[0].GetParentBondedAtom();

                                    while (oParent != null)
                                    {
                                        AEDMLElement oBinding = null;
                                        oMoleculeToEDMLBinding.TryGetValue(oParent, out oBinding);
                                        if (oBinding != null)
                                        {
                                            if (oBinding.EDMLElementType == EDMLElementTypes.Mutator)
                                            {
                                                bOkToAdd = true;
                                                break;
                                            }
                                        }
                                        oParent = oParent.GetParentBondedAtom();
                                    }
                                    break;
                            }
                            if (bOkToAdd)
                            {
                                // Each item carries the element it will convert and the enum
                                // member to convert it to, so the click handler needs no lookup
                                // against the selection.
                                EDMLTypeToolStripMenuItem NewTypeItem = new EDMLTypeToolStripMenuItem(oType.Value);
                                NewTypeItem.EDMLElement = oSelectedElement;
                                NewTypeItem.TypeValue = oType.Key;
                                oChangeTypeMenuItem.DropDownItems.Add(NewTypeItem);
                            }
                        }
                    }


                    // "Add Variable" appears only for a formula value.
                    if (oSelectedElement.EDMLElementType == EDMLElementTypes.Value && ((AValue)oSelectedElement).Type == ValueTypes.Formula)
                    {
                        // The click handler adds a variable to every selected formula atom, but
                        // this item is only built when a single atom is selected.
                        ToolStripMenuItem oAddVariable = new ToolStripMenuItem("Add Variable");
                        oAddVariable.Click += AddVariableMenuItem_Click;
                        oMoleculeRenderControl.MenuOptions.Add(oAddVariable);
                    }
                    if (oSelectedElement.EDMLElementType == EDMLElementTypes.Component)
                    {
                        switch (((AComponent)oSelectedElement).Type)
                        {
                            case ComponentTypes.LineComponent:
                                ToolStripMenuItem oChangeLineType = new ToolStripMenuItem("Change Line Type");
                                oChangeLineType.DropDownItemClicked += oChangeLineTypeMenuItem_DropDownItemClicked;
                                // Line components get a second menu for their subtype, separate
                                // from Change Type, whose choices are component kinds.
                                oMoleculeRenderControl.MenuOptions.Add(oChangeLineType);
                                // Every line subtype is listed with no filtering, unlike the
                                // Change Type menu.
                                foreach (KeyValuePair<Enum, string> oType in ZALDETIA.EDMLCore.EnumHelper.ToList(typeof(LineComponentTypes), true))
                                {
                                    EDMLTypeToolStripMenuItem NewTypeItem = new EDMLTypeToolStripMenuItem(oType.Value);
                                    NewTypeItem.EDMLElement = oSelectedElement;
                                    NewTypeItem.TypeValue = oType.Key;
                                    oChangeLineType.DropDownItems.Add(NewTypeItem);
                                }
                                break;
                            case ComponentTypes.RadiusComponent:
                                ToolStripMenuItem oChangeRadiusType = new ToolStripMenuItem("Change Radius Type");
                                oChangeRadiusType.DropDownItemClicked += oChangeRadiusTypeMenuItem_DropDownItemClicked;
                                // Radius components get the same kind of menu, listing every
                                // RadiusComponentTypes member.
                                oMoleculeRenderControl.MenuOptions.Add(oChangeRadiusType);
                                foreach (KeyValuePair<Enum, string> oType in ZALDETIA.EDMLCore.EnumHelper.ToList(typeof(RadiusComponentTypes), true))
                                {
                                    EDMLTypeToolStripMenuItem NewTypeItem = new EDMLTypeToolStripMenuItem(oType.Value);
                                    NewTypeItem.EDMLElement = oSelectedElement;
                                    NewTypeItem.TypeValue = oType.Key;
                                    oChangeRadiusType.DropDownItems.Add(NewTypeItem);
                                }
                                break;
                        }

                    }
                }
            }
            // The side panel gets one group per selected atom that has a binding. Atoms missing
            // from the map are skipped.
            oEntryFieldTest.EntryFieldGroups.Clear();
            foreach (AtomMoleculeElement oAtom in oMoleculeRenderControl.SelectedAtoms)
            {
                AEDMLElement oSelectedElement = null;
                oMoleculeToEDMLBinding.TryGetValue(oAtom, out oSelectedElement);
                if (oSelectedElement != null)
                {
                    // Every group built here is captioned "Selected Item" and is registered in
                    // oEntryGroupToEDMLBinding along with its nested groups, so each selection
                    // change adds new entries to that map.
                    EntryFieldGroupControl oEntryGroup = GenerateEntryGroup(oSelectedElement, "Selected Item");
                    if (oEntryGroup != null)
                    {
                        oEntryFieldTest.EntryFieldGroups.Add(oEntryGroup);
                        oEntryGroup.Focus();
                    }
                }

            }
        }

        /// <summary>
        /// Handles edits to any label created by GenerateGenericLabel. The label's parent atom
        /// picks the element, and the label's name picks the field.
        /// </summary>
        private void Label_TextChanged(object sender, EventArgs e)
        {
            //This is a string labeled property for a molecule atom
            LabelElement oLabel = (LabelElement)sender;
            // A label that is not bonded to an atom has no element to update and is ignored.
            AtomMoleculeElement oParent = oLabel.GetParentBondedAtom();
            if (oParent != null)
            {
                // A label whose parent atom is not in the map is ignored. That includes labels on
                // a model atom, which GenerateAtomFromModel never adds to the map.
                if (oMoleculeToEDMLBinding.ContainsKey(oParent))
                {
                    AEDMLElement oUpdatedElement = oMoleculeToEDMLBinding[oParent];
                    if (oLabel.Value != null)
                    {
                        // oLabel.Name is the property key, so it must equal one of the case
                        // strings in the UpdateEDML* switches, such as "FieldName". The label's
                        // Value wins over its Text when set. Unlike entry-field edits, no layout
                        // rebuild follows.
                        UpdateEDMLElement(ref oUpdatedElement, oLabel.Name, oLabel.Value);
                    }
                    else
                    {
                        UpdateEDMLElement(ref oUpdatedElement, oLabel.Name, oLabel.Text);
                    }
                }
            }
        }

        private void oSourceProperties_ListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemAdded:
                case ListChangedType.ItemDeleted:
                    // Only adds and deletes rebuild the diagram. Each added element rebuilds
                    // everything, so adding N elements builds the layout N times. Clearing the
                    // list raises Reset, which triggers no rebuild.
                    UpdateMoleculeLayout();
                    break;
            }
        }

        /// <summary>
        /// This is attached to every bound atom; the body is empty, so electron property changes do
        /// nothing here.
        /// </summary>
        private void Atom_ElectronPropertyChanged(object sender, AtomMoleculeElement.ElectronPropertyChangedEventArgs e)
        {

        }

        /// <summary>
        /// Any change of selection in the render control refreshes the menus and the side panel for
        /// the new selection.
        /// </summary>
        private void oMoleculeRenderControl_SelectionChanged(object sender, EventArgs e)
        {
            OnSelectedMoleculeElementChanged();
        }

        /// <summary>
        /// Converts the element carried by the clicked item, replaces every reference to it,
        /// rebuilds, restores the selection and then refreshes the menus. When TypeValue is null or
        /// ConvertType returns null, nothing is replaced, but the diagram is still rebuilt and the
        /// selection restored.
        /// </summary>
        private void ChangeTypeMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Every item placed in these drop-downs is an EDMLTypeToolStripMenuItem, so this cast
            // holds for items built in OnSelectedMoleculeElementChanged.
            EDMLTypeToolStripMenuItem Item = (EDMLTypeToolStripMenuItem)e.ClickedItem;
            if (Item.TypeValue != null)
            {
                AEDMLElement oNewElement = null;
                // The conversion is chosen by element family. The item's TypeValue has to be a
                // member of that family's enum, which holds for items built from the same family's
                // type list.
                switch (Item.EDMLElement.EDMLElementType)
                {
                    case EDMLElementTypes.Property:
                        oNewElement = ((AProperty)Item.EDMLElement).ConvertType((PropertyTypes)Item.TypeValue);
                        break;
                    case EDMLElementTypes.Value:
                        oNewElement = ((AValue)Item.EDMLElement).ConvertType((ValueTypes)Item.TypeValue);
                        break;
                    case EDMLElementTypes.Mutator:
                        oNewElement = ((AMutator)Item.EDMLElement).ConvertType((MutatorTypes)Item.TypeValue);
                        break;
                    case EDMLElementTypes.Component:
                        oNewElement = ((AComponent)Item.EDMLElement).ConvertType((ComponentTypes)Item.TypeValue);
                        break;
                }
                if (oNewElement != null)
                {
                    // The arguments do not depend on oSelectedAtom, so every pass repeats the same
                    // search and replace. The menu is only built for a single selected atom, which
                    // makes one pass.
                    foreach (AtomMoleculeElement oSelectedAtom in oMoleculeRenderControl.SelectedAtoms)
                    {
                        UpdateSourceElements(Item.EDMLElement, oNewElement);
                    }
                }
            }
            // The rebuild runs whether or not anything was replaced.
            UpdateMoleculeLayout();

            // The selection is copied to a separate list first because the Clear calls below empty
            // the collection being read.
            List<APhysicalMoleculeElement> oCurrentSelection = new List<APhysicalMoleculeElement>();

            foreach (APhysicalMoleculeElement oSelectedElement in oMoleculeRenderControl.SelectedElements)
            {
                oCurrentSelection.Add(oSelectedElement);
            }

            // The rebuild above created new atom objects, so the old selection refers to atoms
            // that are no longer drawn. The selection is copied, cleared, and re-made by ID. An
            // atom is reselected only if its rebuilt counterpart carries the same ID, and atom IDs
            // are copied from each element's UniqueID.
            oMoleculeRenderControl.SelectedElements.Clear();
            // All four selection collections are cleared, so none of them still holds an atom,
            // electron or label from the discarded build.
            oMoleculeRenderControl.SelectedAtoms.Clear();
            oMoleculeRenderControl.SelectedElectrons.Clear();
            oMoleculeRenderControl.SelectedLables.Clear();

            foreach (APhysicalMoleculeElement oSelectedElement in oCurrentSelection)
            {
                oMoleculeRenderControl.SelectElement(oSelectedElement.ID);
            }

            // This rebuilds the context menu and the entry panel against the new atoms and the
            // refilled binding map. The menu items built for the old selection point at the
            // element that was just replaced.
            OnSelectedMoleculeElementChanged();
        }

        /// <summary>
        /// Converts a line component to the clicked line subtype, swaps every reference through
        /// UpdateSourceElements and rebuilds the diagram. The rebuild runs even when no conversion
        /// happens.
        /// </summary>
        private void oChangeLineTypeMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            EDMLTypeToolStripMenuItem Item = (EDMLTypeToolStripMenuItem)e.ClickedItem;
            if (Item.TypeValue != null)
            {
                AEDMLElement oNewElement = null;
                // Item.EDMLElement is the component captured when the menu was built. The search
                // compares references, so it finds slots only while that object is still in the
                // tree.
                oNewElement = ((ALineComponent)Item.EDMLElement).ConvertType((LineComponentTypes)Item.TypeValue);
                if (oNewElement != null)
                {
                    // As in ChangeTypeMenuItem_DropDownItemClicked, each pass repeats the same
                    // replacement. This handler does not restore the selection after the rebuild.
                    foreach (AtomMoleculeElement oSelectedAtom in oMoleculeRenderControl.SelectedAtoms)
                    {
                        UpdateSourceElements(Item.EDMLElement, oNewElement);
                    }
                }
            }
            UpdateMoleculeLayout();
        }

        /// <summary>
        /// Follows the same flow as the line-type handler, for radius subtypes.
        /// </summary>
        private void oChangeRadiusTypeMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            EDMLTypeToolStripMenuItem Item = (EDMLTypeToolStripMenuItem)e.ClickedItem;
            if (Item.TypeValue != null)
            {
                AEDMLElement oNewElement = null;
                oNewElement = ((ARadiusComponent)Item.EDMLElement).ConvertType((RadiusComponentTypes)Item.TypeValue);
                if (oNewElement != null)
                {
                    foreach (AtomMoleculeElement oSelectedAtom in oMoleculeRenderControl.SelectedAtoms)
                    {
                        UpdateSourceElements(Item.EDMLElement, oNewElement);
                    }
                }
            }
            UpdateMoleculeLayout();
        }

        /// <summary>
        /// Adds one empty standard variable to each selected atom that is bound to a formula value,
        /// then rebuilds once after the loop. Selected atoms bound to anything else are left alone.
        /// </summary>
        private void AddVariableMenuItem_Click(object sender, EventArgs e)
        {
            foreach (AtomMoleculeElement oAtom in oMoleculeRenderControl.SelectedAtoms)
            {
                FormulaValue oFormulaValue = null;
                AEDMLElement oBoundElement = null;

                // The scan goes through every entry of the atom map for each selected atom, so its
                // cost grows with the size of the diagram.
                foreach (KeyValuePair<AMoleculeElement, AEDMLElement> oMoleculeEDMLBinding in oMoleculeToEDMLBinding)
                {
                    // The binding is found by ID rather than by atom instance, and the first match
                    // wins.
                    if (oMoleculeEDMLBinding.Key.ID == oAtom.ID)
                    {
                        oBoundElement = oMoleculeEDMLBinding.Value;
                        break;
                    }
                }

                // The element family and the value type are both checked first, so the cast runs
                // only for a value whose Type is Formula.
                if (oBoundElement != null && oBoundElement.EDMLElementType == EDMLElementTypes.Value && ((AValue)oBoundElement).Type == ValueTypes.Formula)
                {
                    oFormulaValue = (FormulaValue)oBoundElement;
                }



                if (oFormulaValue != null)
                {
                    // The new variable starts with an empty ID and an empty static value. Its
                    // electron label is "V: " followed by that ID.
                    oFormulaValue.Variables.Add(new StandardFormulaVariable("", new StaticValue("", "")));
                }
            }
            UpdateMoleculeLayout();
        }

        /// <summary>
        /// Unlike the validated handler, this one casts the parent group before the lookup and
        /// passes the field's Text instead of its CurrentValue. It also rebuilds after the update.
        /// </summary>
        private void EntryGroup_EntryFieldTextChanged(object sender, EntryFieldValueChangedEventArgs e)
        {
            AEDMLElement oUpdatedElement = oEntryGroupToEDMLBinding[(GenericDEC.EntryFieldGroupControl)e.UpdatedField.ParentEntryFieldGroup];
            if (oUpdatedElement != null)
            {
                UpdateEDMLElement(ref oUpdatedElement, e.UpdatedField.ID, e.UpdatedField.Text);
                UpdateMoleculeLayout();
            }
        }

        /// <summary>
        /// Writes a validated side-panel field back into its element. The field's parent group
        /// picks the element from oEntryGroupToEDMLBinding, and the field's ID and CurrentValue
        /// become the property name and value passed to UpdateEDMLElement.
        /// </summary>
        private void EntryGroup_EntryFieldValidated(object sender, EntryFieldValueChangedEventArgs e)
        {
            // The indexer throws KeyNotFoundException for a group that was never registered; the
            // null check only covers a stored null.
            AEDMLElement oUpdatedElement = oEntryGroupToEDMLBinding[e.UpdatedField.ParentEntryFieldGroup];
            if (oUpdatedElement != null)
            {
                UpdateEDMLElement(ref oUpdatedElement, e.UpdatedField.ID, e.UpdatedField.CurrentValue);
                // Every validated field triggers a full rebuild, which recreates the atoms and
                // refills the atom binding map.
                UpdateMoleculeLayout();
            }

        }
    }

}
