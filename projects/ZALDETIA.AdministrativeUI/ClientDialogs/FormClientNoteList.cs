// Written from its caller (formNewClient's notes button).
using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// The client's notes, oldest first, read through the data access (GetClientNotes); a note
    /// added or edited (its text in FormEditText, its type from GetClientNoteTypes) is saved at once
    /// (SaveClientNote), a deleted one deleted (DeleteClientNote).
    /// </summary>
    public class FormClientNoteList : Form
    {
        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly Guid m_gClientID;
        /// <summary>
        /// Each row's Tag holds the ClientNote object itself, so an edit changes that object before
        /// it is saved.
        /// </summary>
        private ListView listNotes;
        /// <summary>
        /// The note type applied to a note on save; it is filled once in the constructor.
        /// </summary>
        private ComboBox comboNoteType;

        public FormClientNoteList(ARemoteDataAccessSQL rda, Icon icon, Guid clientID, clsApplicationConfiguration config)
        {
            m_RDA = rda;
            m_gClientID = clientID;
            InitializeComponent(icon);
            foreach (ClientNoteType type in m_RDA.GetClientNoteTypes(false))
            {
                comboNoteType.Items.Add(type);
            }
            // With no note types the combo stays empty and its SelectedItem null, so EditNote
            // keeps a note's own type.
            if (comboNoteType.Items.Count > 0)
            {
                comboNoteType.SelectedIndex = 0;
            }
            LoadNotes();
        }

        private void LoadNotes()
        {
            listNotes.Items.Clear();
            ClientNoteList notes = m_RDA.GetClientNotes(m_gClientID);
            notes.Sort();
            foreach (ClientNote note in notes)
            {
                ListViewItem item = new ListViewItem(note.EntryDate.ToString());
                // A note with no type shows a blank type column.
                item.SubItems.Add(note.NoteType?.Name);
                item.SubItems.Add(note.Note);
                item.Tag = note;
                listNotes.Items.Add(item);
            }
        }

        private void EditNote(ClientNote note)
        {
            using (FormEditText frm = new FormEditText(note.Note, "Note", Icon))
            {
                // On Cancel the note is neither changed nor saved, so a new note from Add is
                // dropped.
                if (frm.ShowDialog(this) == DialogResult.OK)
                {
                    note.Note = frm.EditedText;
                    // The combo's current type is applied to every saved note, an existing one
                    // too, not just a new one; the note's own type is kept only when nothing is
                    // chosen.
                    note.NoteType = (ClientNoteType)comboNoteType.SelectedItem ?? note.NoteType;
                    m_RDA.SaveClientNote(note, m_gClientID);
                    LoadNotes();
                }
            }
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            // The entry date is taken when Add is clicked, before the text is entered.
            EditNote(new ClientNote { ID = Guid.NewGuid(), EntryDate = DateTime.Now });
        }

        /// <summary>
        /// This also handles a double-click on the list, and it needs exactly one chosen row.
        /// </summary>
        private void butEdit_Click(object sender, EventArgs e)
        {
            if (listNotes.SelectedItems.Count == 1)
            {
                EditNote((ClientNote)listNotes.SelectedItems[0].Tag);
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            if (listNotes.SelectedItems.Count == 1 && MessageBox.Show(this, "Delete this note?", Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // The note is deleted by its ID, then the list is read again.
                m_RDA.DeleteClientNote(((ClientNote)listNotes.SelectedItems[0].Tag).ID);
                LoadNotes();
            }
        }

        private void InitializeComponent(Icon icon)
        {
            Button butAdd = DialogLayout.Button("butAdd", "Add", DialogResult.None);
            Button butEdit = DialogLayout.Button("butEdit", "Edit", DialogResult.None);
            Button butDelete = DialogLayout.Button("butDelete", "Delete", DialogResult.None);
            butAdd.Click += butAdd_Click;
            butEdit.Click += butEdit_Click;
            butDelete.Click += butDelete_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Notes", icon, 560, 360,
                butAdd, butEdit, butDelete, DialogLayout.Button("butClose", "Close", DialogResult.Cancel));
            comboNoteType = DialogLayout.Row(table, "Note type", new ComboBox { Name = "comboNoteType", DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "Name" });
            listNotes = DialogLayout.Row(table, "Notes", new ListView { Name = "listNotes", View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false }, true);
            listNotes.Columns.Add("Date", 130);
            listNotes.Columns.Add("Type", 100);
            listNotes.Columns.Add("Note", 260);
            listNotes.DoubleClick += butEdit_Click;
        }
    }
}
