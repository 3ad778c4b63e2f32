/* Host stand-in, not part of the program: Debian's libgdiplus hands Pango the still empty
   fontconfig set of a PrivateFontCollection, so no font of such a collection can be measured.
   Preloaded (LD_PRELOAD), this no-op keeps Pango on the system's fonts, where the private
   font is found by its family name. */
void pango_fc_font_map_set_config(void *fontmap, void *config) {}
